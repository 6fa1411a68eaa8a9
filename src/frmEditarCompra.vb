Partial Friend Class frmEditarCompra

    ''' <summary>
    ''' Decides between insert and update in btnGuardar_Click, sets the window title, and controls
    ''' whether Load reads an existing row; any value above zero is used as the row id in the WHERE
    ''' clauses.
    ''' </summary>
    Private _idCompra As Integer = 0   ' 0 = nuevo; >0 = edición

    ' Constructor para nuevo
    Public Sub New()
        InitializeComponent()
    End Sub

    'Constructor para editar
    Public Sub New(ByVal idCompra As Integer)
        InitializeComponent()
        ' Only stored here; the row is read later in the Load handler, after the combo boxes are
        ' filled, so CargarDatos can match its values against their items.
        _idCompra = idCompra
    End Sub

    ''' <summary>
    ''' Order matters: the document types and currencies must already be in the combos before
    ''' CargarDatos runs, because it selects a document type by prefix and sets the currency text
    ''' from the stored row.
    ''' </summary>
    Private Sub frmEditarCompra_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        CargarTiposComprobanteSunat()
        ' The fallback list guarantees at least one item, so a new record starts with a document
        ' type selected.
        If cboTipoDoc.Items.Count > 0 Then cboTipoDoc.SelectedIndex = 0

        cboMoneda.Items.AddRange({"PEN", "USD"})
        cboMoneda.SelectedIndex = 0

        Me.Text = If(_idCompra = 0, "Nuevo documento de compra", "Editar documento de compra")

        If _idCompra > 0 Then
            CargarDatos()
        End If
    End Sub

    ''' <summary>
    ''' Fills the document type list from the active rows of tbl_sunat_tabla10, ordered by code and
    ''' shown as "code - description", e.g. "01 - FACTURA"; CargarDatos matches on the leading code
    ''' and btnGuardar_Click extracts it.
    ''' </summary>
    Private Sub CargarTiposComprobanteSunat()
        cboTipoDoc.Items.Clear()
        Try
            Dim ds As DataSet = BDTools.CargaDS(
            "SELECT codigo, descripcion_corta FROM tbl_sunat_tabla10 " &
                "WHERE vigente=1 ORDER BY codigo")

            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                For Each dr As DataRow In ds.Tables(0).Rows
                    cboTipoDoc.Items.Add(
                    dr("codigo").ToString() & " - " & dr("descripcion_corta").ToString()
                )
                Next
            End If
        Catch ex As Exception
            ' The error is logged rather than shown, so a failed query leaves the list empty and
            ' the fixed list below is used instead.
            EventLogHelper.LogError("frmEditarCompra.CargarTiposComprobanteSunat", ex, Nothing)
        End Try

        ' Fallback si la tabla no existe aún
        If cboTipoDoc.Items.Count = 0 Then
            ' The fixed entries keep the same "code - text" shape as the database rows, so prefix
            ' matching and the two-character slice in btnGuardar_Click work either way.
            cboTipoDoc.Items.AddRange({"01 - FACTURA", "03 - BOLETA",
                                   "07 - N/CRÉDITO", "08 - N/DÉBITO"})
        End If
    End Sub

    ''' <summary>
    ''' Copies the stored header row into the controls; if no row comes back for the id, the form
    ''' stays blank, but saving still runs an UPDATE for that id.
    ''' </summary>
    Private Sub CargarDatos()
        Dim ds As DataSet = BDTools.CargaDS("SELECT * FROM tbl_compras_cabecera WHERE id=" & _idCompra)
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return

        Dim dr As DataRow = ds.Tables(0).Rows(0)
        txtProveedor.Text = dr("razon_social").ToString()
        ' Nullable columns are checked with IsDBNull and shown as empty text.
        txtRUC.Text = If(IsDBNull(dr("ruc_proveedor")), "", dr("ruc_proveedor").ToString())

        ' Seleccionar tipo de doc por el código (primeros 2 chars)
        Dim codTipo As String = dr("tipo_doc").ToString()
        For i As Integer = 0 To cboTipoDoc.Items.Count - 1
            ' Prefix match: a stored "01" selects "01 - FACTURA"; the first matching item wins,
            ' and if none match, the default chosen in Load stays selected.
            If cboTipoDoc.Items(i).ToString().StartsWith(codTipo) Then
                cboTipoDoc.SelectedIndex = i
                Exit For
            End If
        Next

        txtSerie.Text = dr("serie").ToString()
        txtNumero.Text = dr("numero").ToString()
        dtpFechaEmision.Value = CDate(dr("fecha_emision"))
        ' The optional due date is held in the picker's check box: a NULL column unchecks it and
        ' leaves its value alone, and btnGuardar_Click writes NULL back while it stays unchecked.
        dtpFechaVence.Checked = Not IsDBNull(dr("fecha_vencimiento"))
        If dtpFechaVence.Checked Then dtpFechaVence.Value = CDate(dr("fecha_vencimiento"))
        cboMoneda.Text = dr("moneda").ToString()
        txtSubtotal.Text = dr("subtotal").ToString()
        txtIGV.Text = dr("igv").ToString()
        txtTotal.Text = dr("total").ToString()
        txtObservaciones.Text = If(IsDBNull(dr("observaciones")), "", dr("observaciones").ToString())
    End Sub

    ''' <summary>
    ''' Prepares text for a single-quoted SQL literal by doubling each backslash and each quote, so
    ''' O'Brien becomes O''Brien; Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscaparSql(ByVal valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Validates the input, then builds an INSERT (new record) or an UPDATE (existing id) as one
    ''' SQL string, and closes with OK only if BDTools.UpdateRegistrosS does not throw.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        ' Validaciones mínimas
        If String.IsNullOrWhiteSpace(txtProveedor.Text) Then
            MessageBox.Show("El proveedor es requerido.", "Validación",
                       MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtProveedor.Focus() : Exit Sub
        End If

        If String.IsNullOrWhiteSpace(txtSerie.Text) OrElse String.IsNullOrWhiteSpace(txtNumero.Text) Then
            MessageBox.Show("Serie y número son requeridos.", "Validación",
                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim total As Decimal
        ' Commas are stripped as thousands separators before parsing, so with a dot decimal
        ' separator "1,180.00" gives 1180; a total that cannot be parsed or is not positive stops
        ' the save.
        If Not Decimal.TryParse(txtTotal.Text.Replace(",", ""), total) OrElse total <= 0 Then
            MessageBox.Show("El total debe ser mayor a cero.", "Validación",
                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtTotal.Focus() : Exit Sub
        End If

        Dim subtotal As Decimal, igv As Decimal
        ' Subtotal and IGV are optional: when parsing fails, TryParse leaves them at zero, and
        ' zero is saved.
        Decimal.TryParse(txtSubtotal.Text.Replace(",", ""), subtotal)
        Decimal.TryParse(txtIGV.Text.Replace(",", ""), igv)

        ' Extraer código tipo doc (primeros 2 chars)
        Dim tipoDoc As String = cboTipoDoc.Text.Substring(0, 2).Trim()

        ' Builds the due-date fragment already quoted, or the bare keyword NULL, so both
        ' statements can splice it in unchanged.
        Dim sqlFechaVence As String = If(dtpFechaVence.Checked,
                                     "'" & Format(dtpFechaVence.Value, "yyyy-MM-dd") & "'",
                                     "NULL")

        ' Decimals are formatted with the invariant culture and two decimal places, so the SQL
        ' always gets a dot separator, e.g. 1180 becomes 1180.00.
        Dim ci = System.Globalization.CultureInfo.InvariantCulture

        Try
            ' New rows are fixed to estado PENDIENTE and origen MANUAL and record the logged-in
            ' user; an update leaves those columns alone and stamps updated_at instead.
            If _idCompra = 0 Then
                BDTools.UpdateRegistrosS(
                "INSERT INTO tbl_compras_cabecera " &
                "(ruc_proveedor, razon_social, tipo_doc, serie, numero, " &
                 "fecha_emision, fecha_vencimiento, moneda, subtotal, igv, total, " &
                 "estado, origen, observaciones, usuario_alta) " &
                "VALUES ('" & EscaparSql(txtRUC.Text.Trim()) & "', " &
                         "'" & EscaparSql(txtProveedor.Text.Trim()) & "', " &
                         "'" & tipoDoc & "', " &
                         "'" & EscaparSql(txtSerie.Text.Trim()) & "', " &
                         "'" & EscaparSql(txtNumero.Text.Trim()) & "', " &
                         "'" & Format(dtpFechaEmision.Value, "yyyy-MM-dd") & "', " &
                         sqlFechaVence & ", " &
                         "'" & cboMoneda.Text & "', " &
                         subtotal.ToString("0.00", ci) & ", " &
                         igv.ToString("0.00", ci) & ", " &
                         total.ToString("0.00", ci) & ", " &
                         "'PENDIENTE', 'MANUAL', " &
                         "'" & EscaparSql(txtObservaciones.Text) & "', " &
                         "'" & EscaparSql(BDTools._usuarioLogueado) & "')"
            )
            Else
                BDTools.UpdateRegistrosS(
                "UPDATE tbl_compras_cabecera SET " &
                "ruc_proveedor='" & EscaparSql(txtRUC.Text.Trim()) & "', " &
                "razon_social='" & EscaparSql(txtProveedor.Text.Trim()) & "', " &
                "tipo_doc='" & tipoDoc & "', " &
                "serie='" & EscaparSql(txtSerie.Text.Trim()) & "', " &
                "numero='" & EscaparSql(txtNumero.Text.Trim()) & "', " &
                "fecha_emision='" & Format(dtpFechaEmision.Value, "yyyy-MM-dd") & "', " &
                "fecha_vencimiento=" & sqlFechaVence & ", " &
                "moneda='" & cboMoneda.Text & "', " &
                "subtotal=" & subtotal.ToString("0.00", ci) & ", " &
                "igv=" & igv.ToString("0.00", ci) & ", " &
                "total=" & total.ToString("0.00", ci) & ", " &
                "observaciones='" & EscaparSql(txtObservaciones.Text) & "', " &
                "updated_at=NOW() " &
                "WHERE id=" & _idCompra
            )
            End If

            ' Reached only when the save did not throw, so callers can treat OK as a stored
            ' record.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            ' On failure, the form stays open with its input intact so the user can correct it and
            ' retry.
            MessageBox.Show("Error al guardar: " & ex.Message, "Error",
                       MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Closes without writing anything.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
