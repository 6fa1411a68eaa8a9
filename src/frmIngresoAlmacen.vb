''' <summary>
''' Ingreso de artículos al almacén SIN orden de compra (compra directa con
''' comprobante o sin comprobante). Confirma la existencia en el almacén y
''' activa la formación del costo real.
''' Si el ingreso se paga con caja chica, el gasto se registra en la caja chica
''' elegida y queda enlazado al ingreso.
''' </summary>
Partial Public Class frmIngresoAlmacen

    ''' <summary>
    ''' Pairs the text a combo box displays with a numeric id. The combo shows ToString, which
    ''' returns Text, and the code reads the selected id back by casting SelectedItem to ComboItem
    ''' and taking Value.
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

    ''' <summary>
    ''' Handlers are attached here with AddHandler instead of Handles. btnAgregar only appends a
    ''' blank row, which is then filled by typing in the Articulo cell or by using the Buscar
    ''' button.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler btnAgregar.Click, Sub() grid.Rows.Add()
        AddHandler btnQuitar.Click, AddressOf btnQuitar_Click
        AddHandler btnGuardar.Click, AddressOf btnGuardar_Click
        AddHandler btnCerrar.Click, Sub() Me.Close()
        AddHandler cboOrigen.SelectedIndexChanged, AddressOf cboOrigen_Changed
        AddHandler cboPagado.SelectedIndexChanged, AddressOf cboPagado_Changed
        AddHandler grid.CellEndEdit, AddressOf grid_CellEndEdit
        AddHandler grid.CellContentClick, AddressOf grid_CellContentClick
    End Sub

    ''' <summary>
    ''' The styling call sits in an empty Try so that a failure there cannot stop the form from
    ''' loading. Setting SelectedIndex = 0 raises the handlers attached in the constructor, so
    ''' cboOrigen_Changed runs at once: the receipt fields start enabled and chkSustento starts
    ''' checked.
    ''' </summary>
    Private Sub frmIngresoAlmacen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try

        cboOrigen.Items.AddRange(New String() {"Compra directa (con comprobante)", "Sin comprobante"})
        cboOrigen.SelectedIndex = 0
        cboPagado.Items.AddRange(New String() {"CAJA_PRINCIPAL", "CAJA_CHICA", "CREDITO_PROVEEDOR", "TRANSFERENCIA", "OTRO"})
        cboPagado.SelectedIndex = 0
        cboTipoComp.Items.AddRange(New String() {"01 - Factura", "03 - Boleta", "12 - Ticket"})
        cboTipoComp.SelectedIndex = 0
        CargarAlmacenes()
        ' Estado inicial coherente (por defecto CAJA_PRINCIPAL → sin combo de CC).
        cboPagado_Changed(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Gestiona el combo de caja chica: visible y con items solo cuando el
    ''' ingreso lo financia una caja chica (CC en BORRADOR). Así el gasto se
    ''' engancha a la caja chica real.
    ''' </summary>
    Private Sub cboPagado_Changed(sender As Object, e As EventArgs)
        ' A missing selection gives False, which hides the petty cash label and combo. The test
        ' compares the displayed text exactly with "CAJA_CHICA".
        Dim esCC = cboPagado.SelectedItem IsNot Nothing AndAlso cboPagado.SelectedItem.ToString() = "CAJA_CHICA"
        lblCajaChica.Visible = esCC
        cboCajaChica.Visible = esCC
        ' Boxes are loaded only while the combo is empty, so switching back and forth reuses the
        ' first list. A box closed in the meantime stays listed until Guardar checks its estado
        ' again.
        If esCC AndAlso cboCajaChica.Items.Count = 0 Then CargarCajasChicas()
    End Sub

    ''' <summary>
    ''' Lists boxes with estado = 0, newest first. Each label shows the balance as delivered minus
    ''' spent, with nulls read as 0. For example, 500 delivered and 320.50 spent gives "saldo S/
    ''' 179.50". A failure is logged and leaves the combo empty or partly filled; with nothing
    ''' selected, Guardar asks the user to choose a box.
    ''' </summary>
    Private Sub CargarCajasChicas()
        cboCajaChica.Items.Clear()
        Try
            Dim ds = BDTools.CargaDS("SELECT id, Gestor, IFNULL(MontoEntregado,0) ent, IFNULL(MontoGastado,0) gas FROM tbl_cajachicah WHERE estado=0 ORDER BY id DESC")
            For Each row As DataRow In ds.Tables(0).Rows
                Dim saldo As Decimal = Convert.ToDecimal(row("ent")) - Convert.ToDecimal(row("gas"))
                Dim etq As String = String.Format("CC#{0} — {1} (saldo S/ {2:N2})", row("id"), row("Gestor"), saldo)
                cboCajaChica.Items.Add(New ComboItem(etq, Convert.ToInt32(row("id"))))
            Next
            If cboCajaChica.Items.Count > 0 Then cboCajaChica.SelectedIndex = 0
        Catch ex As Exception
            EventLogHelper.LogError("frmIngresoAlmacen.CargarCajasChicas", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Only active warehouses are listed, and a null estado counts as active. This query has no
    ''' Try, so an error here propagates out of Load.
    ''' </summary>
    Private Sub CargarAlmacenes()
        cboAlmacen.Items.Clear()
        Dim ds = BDTools.CargaDS("SELECT id, descripcion FROM tbl_almacenes WHERE IFNULL(estado,1)=1 ORDER BY descripcion")
        For Each row As DataRow In ds.Tables(0).Rows
            cboAlmacen.Items.Add(New ComboItem(row("descripcion").ToString(), Convert.ToInt32(row("id"))))
        Next
        If cboAlmacen.Items.Count > 0 Then cboAlmacen.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Maps the origin combo to the code that is stored. Index 1 gives SIN_COMPROBANTE, and every
    ''' other index, including -1 for no selection, gives COMPRA_DIRECTA.
    ''' </summary>
    Private Function OrigenCodigo() As String
        Select Case cboOrigen.SelectedIndex
            Case 1 : Return "SIN_COMPROBANTE"
            Case Else : Return "COMPRA_DIRECTA"
        End Select
    End Function

    ''' <summary>
    ''' The receipt fields are disabled, not cleared. Any text left in serie or number is then
    ''' ignored by Guardar, because Guardar reads them only when the origin is not SIN_COMPROBANTE.
    ''' chkSustento is reset to match the origin on each change.
    ''' </summary>
    Private Sub cboOrigen_Changed(sender As Object, e As EventArgs)
        Dim sinComp = (OrigenCodigo() = "SIN_COMPROBANTE")
        cboTipoComp.Enabled = Not sinComp : txtSerie.Enabled = Not sinComp
        txtNumero.Enabled = Not sinComp : dtpComprobante.Enabled = Not sinComp
        If sinComp Then chkSustento.Checked = False Else chkSustento.Checked = True
    End Sub

    ''' <summary>
    ''' The grid's uncommitted new row cannot be removed, hence the IsNewRow check. The total is
    ''' recomputed so the removed row's subtotal no longer counts.
    ''' </summary>
    Private Sub btnQuitar_Click(sender As Object, e As EventArgs)
        If grid.CurrentRow IsNot Nothing AndAlso Not grid.CurrentRow.IsNewRow Then
            grid.Rows.Remove(grid.CurrentRow)
            RecalcularTotal()
        End If
    End Sub

    ''' <summary>
    ''' Only an edit of the Articulo column looks the article up. Edits to Cantidad, Merma or Costo
    ''' just recompute the row subtotal and the total. Clearing the article text removes any error
    ''' mark instead of flagging the row.
    ''' </summary>
    Private Sub grid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then Return
        Dim row = grid.Rows(e.RowIndex)
        Try
            If grid.Columns(e.ColumnIndex).Name = "Articulo" Then
                ' A freshly added cell holds Nothing, so If(..., "") turns it into an empty string
                ' before Trim.
                Dim raw = (If(row.Cells("Articulo").Value, "")).ToString().Trim()
                If raw = "" Then
                    MarcarFila(row, True)
                Else
                    Dim r = ResolverArt(raw)
                    ' When the article is found, the cell is rewritten as "id — descripción" with
                    ' its unit, and a default cost is filled in if Costo is blank. When it is not
                    ' found, the row is flagged and UM is blanked.
                    If r.Item1 <> "" Then AplicarArticulo(row, r.Item1, r.Item2, r.Item3) Else MarcarFila(row, False)
                End If
            End If
            RecalcularFila(row) : RecalcularTotal()
        Catch ex As Exception
            EventLogHelper.LogError("frmIngresoAlmacen.CellEndEdit", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Only clicks in the Buscar column open the search dialog. The text before " — " in the
    ''' current cell is passed as the initial filter, so "A001 — Harina" filters by "A001".
    ''' </summary>
    Private Sub grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then Return
        If grid.Columns(e.ColumnIndex).Name <> "Buscar" Then Return
        Dim row = grid.Rows(e.RowIndex)
        Dim actual As String = (If(row.Cells("Articulo").Value, "")).ToString().Split(New String() {" — "}, StringSplitOptions.None)(0).Trim()
        Try
            Using f As New frmBuscarProducto()
                If actual <> "" Then f.FiltroInicial = actual
                If f.ShowDialog(Me) = DialogResult.OK AndAlso f.ProductoSeleccionado IsNot Nothing Then
                    Dim p = f.ProductoSeleccionado
                    ' The chosen code is resolved again against tbl_articulos, so the row takes
                    ' the database description and unit. If that lookup fails, the dialog's own
                    ' values are applied and the row is marked OK, but Guardar resolves each row
                    ' again and will still block the save.
                    Dim r = ResolverArt(p.Codigo)
                    If r.Item1 <> "" Then
                        AplicarArticulo(row, r.Item1, r.Item2, r.Item3)
                    Else
                        AplicarArticulo(row, p.Codigo, p.Descripcion, p.UnidadMedida)
                    End If
                    RecalcularFila(row) : RecalcularTotal()
                End If
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("frmIngresoAlmacen.BuscarArticulo", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Resuelve un texto "cod — desc" (o un código suelto) contra tbl_articulos
    ''' y devuelve (id, descripcion, UM). Vacío si no existe → "artículo no
    ''' encontrado".
    ''' </summary>
    Private Function ResolverArt(raw As String) As (String, String, String)
        ' Only the text before the first " — " is used as the id, so "A001" and "A001 — Harina"
        ' resolve alike. Single quotes are doubled before the id goes into the SQL literal. A
        ' blank description means the article does not exist. The unit prefers unidad_medida_base,
        ' then UMedida, and becomes "" when the lookup returns Nothing.
        If String.IsNullOrWhiteSpace(raw) Then Return ("", "", "")
        Dim id As String = raw.Split(New String() {" — "}, StringSplitOptions.None)(0).Trim()
        If id = "" Then Return ("", "", "")
        Dim idEsc As String = id.Replace("'", "''")
        Dim desc = Conexion.BuscarDato(String.Format("SELECT Descripcion FROM tbl_articulos WHERE id='{0}'", idEsc), 0)
        If desc Is Nothing OrElse desc.Length = 0 Then Return ("", "", "")
        Dim um = If(Conexion.BuscarDato(String.Format("SELECT IFNULL(unidad_medida_base,UMedida) FROM tbl_articulos WHERE id='{0}'", idEsc), 0), "")
        Return (id, desc, um)
    End Function

    ''' <summary>
    ''' Costo is filled only when it is blank, so a cost typed by the user survives choosing the
    ''' article again. The default comes from fn_costo_real_articulo, passed through Val, so a
    ''' missing result becomes 0.
    ''' </summary>
    Private Sub AplicarArticulo(row As DataGridViewRow, id As String, desc As String, um As String)
        row.Cells("Articulo").Value = String.Format("{0} — {1}", id, desc)
        row.Cells("UM").Value = um
        If String.IsNullOrWhiteSpace((If(row.Cells("Costo").Value, "")).ToString()) Then
            row.Cells("Costo").Value = Val(Conexion.BuscarDato(String.Format("SELECT fn_costo_real_articulo('{0}')", id.Replace("'", "''")), 0)).ToString()
        End If
        MarcarFila(row, True)
    End Sub

    ''' <summary>
    ''' ErrorText shows the grid's row error icon. Passing ok = True clears both the tint and the
    ''' message. A failed mark also blanks UM, so no stale unit stays beside an unknown article.
    ''' </summary>
    Private Sub MarcarFila(row As DataGridViewRow, ok As Boolean)
        If row Is Nothing Then Return
        If ok Then
            row.Cells("Articulo").Style.BackColor = Drawing.Color.Empty
            row.ErrorText = ""
        Else
            row.Cells("Articulo").Style.BackColor = Drawing.Color.FromArgb(253, 236, 235)
            row.ErrorText = "Artículo no encontrado: elígelo con el botón […]."
            row.Cells("UM").Value = ""
        End If
    End Sub

    ''' <summary>
    ''' The subtotal is max(0, cantidad − merma) × costo. For example, 10 units with merma 2 at 3.50
    ''' gives 8 × 3.50 = 28.00. A merma larger than the quantity gives 0, never a negative value.
    ''' The result is stored as N2 text, and RecalcularTotal parses that text back.
    ''' </summary>
    Private Sub RecalcularFila(row As DataGridViewRow)
        Dim cant As Decimal = DecOrZero(row.Cells("Cantidad").Value)
        Dim merma As Decimal = DecOrZero(row.Cells("Merma").Value)
        Dim costo As Decimal = DecOrZero(row.Cells("Costo").Value)
        Dim neto As Decimal = Math.Max(0D, cant - merma)
        row.Cells("Subtotal").Value = (neto * costo).ToString("N2")
    End Sub

    ''' <summary>
    ''' Adds up the displayed Subtotal cells, so a row that never went through RecalcularFila counts
    ''' as 0. Guardar does not read this label; it recomputes the total from the cell values.
    ''' </summary>
    Private Sub RecalcularTotal()
        Dim t As Decimal = 0
        For Each row As DataGridViewRow In grid.Rows
            If row.IsNewRow Then Continue For
            t += DecOrZero(row.Cells("Subtotal").Value)
        Next
        lblTotal.Text = String.Format("Total: S/ {0:N2}", t)
    End Sub

    ''' <summary>
    ''' Every check runs before anything is written: warehouse, lines, then petty cash state and
    ''' balance. Only after that does one transaction insert the header and details, confirm the
    ''' entry and, for petty cash, add the linked expense.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs)
        Dim idAlmacen As Integer = If(cboAlmacen.SelectedItem Is Nothing, 0, DirectCast(cboAlmacen.SelectedItem, ComboItem).Value)
        If idAlmacen <= 0 Then MsgWarn("Selecciona un almacén.") : Return

        ' ── 1. Validación: ningún artículo desconocido persiste ──
        Dim lineas As New System.Collections.Generic.List(Of (Art As String, Cant As Decimal, Costo As Decimal, Merma As Decimal))
        ' Rows with empty article text are skipped silently. The first unknown article flags its
        ' row and aborts the whole save. Rows whose quantity is zero or unreadable are still
        ' validated, but they are left out of lineas.
        For Each row As DataGridViewRow In grid.Rows
            If row.IsNewRow Then Continue For
            Dim raw = (If(row.Cells("Articulo").Value, "")).ToString().Trim()
            If raw.Length = 0 Then Continue For
            Dim r = ResolverArt(raw)
            If r.Item1 = "" Then
                MarcarFila(row, False)
                MsgWarn(String.Format("El artículo '{0}' no existe. Elígelo con el botón […] antes de guardar.",
                    raw.Split(New String() {" — "}, StringSplitOptions.None)(0).Trim()))
                Return
            End If
            Dim cant = DecOrZero(row.Cells("Cantidad").Value)
            If cant > 0 Then
                lineas.Add((r.Item1, cant, DecOrZero(row.Cells("Costo").Value), DecOrZero(row.Cells("Merma").Value)))
            End If
        Next
        ' This is reached, for example, when every row has a quantity of 0, or when the grid has
        ' no filled rows.
        If lineas.Count = 0 Then MsgWarn("Agrega al menos un artículo con cantidad mayor a cero.") : Return

        Dim origen = OrigenCodigo()
        Dim tc As String = Nothing, serie As String = Nothing, num As String = Nothing
        ' Para "SIN_COMPROBANTE" los datos del comprobante quedan en NULL.
        If origen <> "SIN_COMPROBANTE" Then
            ' Takes the first two characters of the receipt item, so "03 - Boleta" gives "03".
            ' That code is stored as tipo_comprobante and reused later as the petty cash tipdoc.
            tc = cboTipoComp.SelectedItem.ToString().Substring(0, 2)
            serie = txtSerie.Text.Trim() : num = txtNumero.Text.Trim()
        End If
        ' Uses the same net-quantity formula as RecalcularFila, but on unrounded values rather
        ' than the N2 text in the grid.
        Dim total As Decimal = lineas.Sum(Function(l) Math.Max(0D, l.Cant - l.Merma) * l.Costo)

        ' ── Destino de pago (origen de caja) — se decide ANTES de escribir ──
        Dim pagadoCon As String = cboPagado.SelectedItem.ToString()
        ' Zero means the entry is not financed by petty cash; the expense block later runs only
        ' when this is greater than 0.
        Dim idCajaChica As Integer = 0
        If pagadoCon = "CAJA_CHICA" Then
            If cboCajaChica.SelectedItem Is Nothing Then
                MsgWarn("Selecciona la caja chica que financia este ingreso.") : Return
            End If
            idCajaChica = DirectCast(cboCajaChica.SelectedItem, ComboItem).Value
            ' Pre-validación: la CC debe estar abierta (estado = 0).
            Dim estCC As Integer = CInt(Val(Conexion.BuscarDato(String.Format(
                "SELECT IFNULL(estado,-1) FROM tbl_cajachicah WHERE id={0}", idCajaChica), 0)))
            ' Any estado other than 0, including the −1 that IFNULL substitutes for a null estado,
            ' stops the save before any write.
            If estCC <> 0 Then
                MsgWarn(String.Format("La caja chica CC#{0} ya no está en BORRADOR: no se le pueden agregar gastos.", idCajaChica))
                Return
            End If
            ' Saldo: si el gasto supera el disponible, aviso (continúa si se acepta).
            Dim saldoCC As Decimal = New Decimal(Val(Conexion.BuscarDato(String.Format(
                "SELECT IFNULL(MontoEntregado,0)-IFNULL(MontoGastado,0) FROM tbl_cajachicah WHERE id={0}", idCajaChica), 0)))
            ' For example, a total of 250 against a balance of 179.50 asks for confirmation.
            ' Answering No returns with nothing written. Answering Yes continues, and the box's
            ' SaldoaDevolver then ends up negative.
            If total > saldoCC Then
                If MessageBox.Show(String.Format(
                    "El ingreso (S/ {0:N2}) supera el saldo disponible de la caja chica CC#{1} (S/ {2:N2}).", total, idCajaChica, saldoCC) &
                    vbCrLf & vbCrLf & "¿Registrar de todas formas?",
                    "Saldo insuficiente en caja chica", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
            End If
        End If

        ' ── 2. TRANSACCIÓN: si cualquier paso falla, nada queda a medias ──────
        Dim tx As MySql.Data.MySqlClient.MySqlTransaction = Nothing
        ' Everything from BeginTransaction to CommitTransaction runs on tx, so a throw at any step
        ' reaches the Catch, which rolls back the header, the details, the confirmation call and
        ' the petty cash rows together.
        Try
            tx = DatabaseHelper.BeginTransaction()

            ' El egreso de caja chica y el ingreso al almacén son UNA sola
            ' operación (el dinero sale y la materia entra). Se vinculan en las
            ' DOS direcciones (id_cajachica / id_cajachica_fila en el ingreso;
            ' id_ingreso en el gasto).
            DatabaseHelper.ExecuteNonQuery(tx,
                "INSERT INTO tbl_ingresos_almacen " &
                "(tipo_origen, id_proveedor, nombre_proveedor, tipo_comprobante, serie_comprobante, " &
                "numero_comprobante, fecha_comprobante, responsable_compra, monto_total, id_almacen, " &
                "id_usuario_recepcion, con_sustento_tributario, pagado_con, estado) " &
                "VALUES (@origen, @ruc, @nom, @tc, @serie, @num, @fecha, @resp, @total, @alm, @usu, @sust, @pago, 0)",
                New MySql.Data.MySqlClient.MySqlParameter("@origen", origen),
                New MySql.Data.MySqlClient.MySqlParameter("@ruc", NzStr(txtProvRuc.Text)),
                New MySql.Data.MySqlClient.MySqlParameter("@nom", NzStr(txtProvNombre.Text)),
                New MySql.Data.MySqlClient.MySqlParameter("@tc", If(tc Is Nothing, CType(DBNull.Value, Object), tc)),
                New MySql.Data.MySqlClient.MySqlParameter("@serie", If(Not String.IsNullOrEmpty(serie), CType(serie, Object), CType(DBNull.Value, Object))),
                New MySql.Data.MySqlClient.MySqlParameter("@num", If(Not String.IsNullOrEmpty(num), CType(num, Object), CType(DBNull.Value, Object))),
                New MySql.Data.MySqlClient.MySqlParameter("@fecha", If(origen = "SIN_COMPROBANTE", CType(DBNull.Value, Object), CType(dtpComprobante.Value.Date, Object))),
                New MySql.Data.MySqlClient.MySqlParameter("@resp", NzStr(txtResponsable.Text)),
                New MySql.Data.MySqlClient.MySqlParameter("@total", total),
                New MySql.Data.MySqlClient.MySqlParameter("@alm", idAlmacen),
                New MySql.Data.MySqlClient.MySqlParameter("@usu", BDTools._usuarioLogueado),
                New MySql.Data.MySqlClient.MySqlParameter("@sust", If(chkSustento.Checked, 1, 0)),
                New MySql.Data.MySqlClient.MySqlParameter("@pago", cboPagado.SelectedItem.ToString()))
            ' LAST_INSERT_ID is per connection, so this scalar has to run on the same transaction
            ' as the header insert to return this entry's id.
            Dim idIng As Integer = Convert.ToInt32(DatabaseHelper.ExecuteScalar(tx, "SELECT LAST_INSERT_ID()"))

            Dim sec As Integer = 0
            For Each l In lineas
                sec += 1
                ' cantidad is stored gross, while costo_total uses the net amount. For example,
                ' cant 10, merma 2 and costo 3.50 store cantidad 10, merma 2 and costo_total
                ' 28.00.
                Dim neto As Decimal = Math.Max(0D, l.Cant - l.Merma)
                DatabaseHelper.ExecuteNonQuery(tx,
                    "INSERT INTO tbl_ingresos_almacen_detalle (id_ingreso, sec, id_articulo, cantidad, " &
                    "costo_unit, costo_total, merma_recepcion) VALUES (@ing, @sec, @art, @cant, @costo, @tot, @merma)",
                    New MySql.Data.MySqlClient.MySqlParameter("@ing", idIng),
                    New MySql.Data.MySqlClient.MySqlParameter("@sec", sec),
                    New MySql.Data.MySqlClient.MySqlParameter("@art", l.Art),
                    New MySql.Data.MySqlClient.MySqlParameter("@cant", l.Cant),
                    New MySql.Data.MySqlClient.MySqlParameter("@costo", l.Costo),
                    New MySql.Data.MySqlClient.MySqlParameter("@tot", neto * l.Costo),
                    New MySql.Data.MySqlClient.MySqlParameter("@merma", l.Merma))
            Next

            ' Confirma el ingreso: existencia al almacén + formación de costo real.
            DatabaseHelper.ExecuteNonQuery(tx, "CALL sp_confirmar_ingreso_almacen(@id)",
                                           New MySql.Data.MySqlClient.MySqlParameter("@id", idIng))

            ' ── 3. Registrar la afectación de caja enlazada ──────────────────
            If idCajaChica > 0 Then
                ' Re-comprobación atómica: que la CC siga abierta dentro de la tx.
                Dim est = DatabaseHelper.ExecuteScalar(tx, "SELECT estado FROM tbl_cajachicah WHERE id=@id FOR UPDATE",
                    New MySql.Data.MySqlClient.MySqlParameter("@id", idCajaChica))
                ' FOR UPDATE keeps the header row locked until commit or rollback. A box that is
                ' no longer open throws here, and the entry already written in this transaction is
                ' rolled back with it.
                If est Is Nothing OrElse CInt(Val(est.ToString())) <> 0 Then
                    Throw New Exception(String.Format("La caja chica CC#{0} ya no está en BORRADOR — no se puede registrar el gasto.", idCajaChica))
                End If
                ' The next line number within this box is the existing maximum plus one, or 1 for
                ' a box with no lines yet. It is reused below as id_cajachica_fila on the entry.
                Dim seq As Integer = CInt(Val(DatabaseHelper.ExecuteScalar(tx,
                    "SELECT IFNULL(MAX(seq),0)+1 FROM tbl_cajachicad WHERE id=@id",
                    New MySql.Data.MySqlClient.MySqlParameter("@id", idCajaChica)).ToString()))
                ' Enlace al ingreso (id_ingreso) con tipdoc = código del
                ' comprobante usado o "00" sin comprobante. El documento es
                ' serie-número del comprobante o el id del ingreso sin comprobante.
                Dim docTxt As String = If(String.IsNullOrEmpty(serie), String.Format("ING-{0}", idIng), String.Format("{0}-{1}", serie, num))
                ' tc is Nothing only for SIN_COMPROBANTE, which gives tipdoc "00". The expense
                ' amount is the entry's full total, and its date is the server's CURDATE rather
                ' than the receipt date.
                DatabaseHelper.ExecuteNonQuery(tx, "INSERT INTO tbl_cajachicad " &
                    "(id, seq, tipdoc, documento, id_proveedor, proveedor, descripcion, monto, fecha_operacion, referencia, id_ingreso) " &
                    "VALUES (@id, @seq, @td, @doc, @idprov, @prov, @desc, @monto, CURDATE(), @ref, @ing)",
                    New MySql.Data.MySqlClient.MySqlParameter("@id", idCajaChica),
                    New MySql.Data.MySqlClient.MySqlParameter("@seq", seq),
                    New MySql.Data.MySqlClient.MySqlParameter("@td", If(tc, "00")),
                    New MySql.Data.MySqlClient.MySqlParameter("@doc", docTxt),
                    New MySql.Data.MySqlClient.MySqlParameter("@idprov", NzStr(txtProvRuc.Text)),
                    New MySql.Data.MySqlClient.MySqlParameter("@prov", NzStr(txtProvNombre.Text)),
                    New MySql.Data.MySqlClient.MySqlParameter("@desc", String.Format("Ingreso almacén #{0}", idIng)),
                    New MySql.Data.MySqlClient.MySqlParameter("@monto", total),
                    New MySql.Data.MySqlClient.MySqlParameter("@ref", String.Format("ING-{0}", idIng)),
                    New MySql.Data.MySqlClient.MySqlParameter("@ing", idIng))
                ' Vínculo ingreso → CC (id_cajachica / id_cajachica_fila).
                DatabaseHelper.ExecuteNonQuery(tx,
                    "UPDATE tbl_ingresos_almacen SET id_cajachica=@cc, id_cajachica_fila=@seq WHERE id=@ing",
                    New MySql.Data.MySqlClient.MySqlParameter("@cc", idCajaChica),
                    New MySql.Data.MySqlClient.MySqlParameter("@seq", seq),
                    New MySql.Data.MySqlClient.MySqlParameter("@ing", idIng))
                ' Recalcula el gasto de la caja chica a partir de sus detalles.
                DatabaseHelper.ExecuteNonQuery(tx,
                    "UPDATE tbl_cajachicah h SET MontoGastado=IFNULL((SELECT SUM(monto) FROM tbl_cajachicad WHERE id=h.id),0), " &
                    "SaldoaDevolver=IFNULL(h.MontoEntregado,0)-IFNULL((SELECT SUM(monto) FROM tbl_cajachicad WHERE id=h.id),0) " &
                    "WHERE h.id=@cc",
                    New MySql.Data.MySqlClient.MySqlParameter("@cc", idCajaChica))
            End If

            ' tx is cleared right after the commit. If the message or the grid reset then throws,
            ' the Catch will not try to roll back a transaction that was already committed.
            DatabaseHelper.CommitTransaction(tx)
            tx = Nothing

            Dim msgCC As String = If(idCajaChica > 0, String.Format(" · registrado en caja chica CC#{0}", idCajaChica), "")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                String.Format("Ingreso #{0} confirmado — {1} artículo(s) al almacén, costos recalculados{2}.",
                              idIng, lineas.Count, msgCC), MessageBoxEffects.MessageType.Hability)
            ' Only the lines and the serie and number are cleared. Supplier, responsible person,
            ' warehouse and payment method stay set for the next entry.
            grid.Rows.Clear() : RecalcularTotal() : txtSerie.Clear() : txtNumero.Clear()
        Catch ex As Exception
            ' A failure during rollback is swallowed, so the original exception is the one that
            ' gets logged and shown.
            Try
                If tx IsNot Nothing Then DatabaseHelper.RollbackTransaction(tx)
            Catch
            End Try
            EventLogHelper.LogError("frmIngresoAlmacen.Guardar", ex, Nothing)
            MessageBox.Show("No se pudo confirmar el ingreso (revertido):" & vbCrLf & vbCrLf & ex.Message,
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A blank or whitespace-only text becomes DBNull, so the column is stored as NULL. Any other
    ''' text is trimmed.
    ''' </summary>
    Private Function NzStr(s As String) As Object
        If Not String.IsNullOrWhiteSpace(s) Then Return s.Trim()
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Shows the warning in the main window's message strip, not in a modal dialog.
    ''' </summary>
    Private Sub MsgWarn(t As String)
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, t, MessageBoxEffects.MessageType.Warning)
    End Sub

    ''' <summary>
    ''' Nothing and DBNull give 0. Otherwise the result is whatever TryParseImporte leaves in d,
    ''' which starts at 0; its return value is ignored.
    ''' </summary>
    Private Function DecOrZero(v As Object) As Decimal
        If v Is Nothing OrElse IsDBNull(v) Then Return 0
        Dim d As Decimal = 0
        ResumenHelper.TryParseImporte(v.ToString(), d)
        Return d
    End Function

    ''' <summary>
    ''' Builds an auto-sized label with the given text at position (x, y).
    ''' </summary>
    Private Function NuevoLbl(t As String, x As Integer, y As Integer) As Label
        Return New Label() With {.Text = t, .Location = New Drawing.Point(x, y), .AutoSize = True}
    End Function

End Class
