' Windows form that loads the purchase-document proposals of one period from
' tbl_sire_propuesta_compras, previews them in a SourceGrid and copies the checked rows into
' tbl_compras_cabecera. Load builds reusable cell views, the nine-column header and the period
' list. Preview fills _filas, whose index i is drawn on grid row i+1, and marks a row as new when
' its id is absent from tbl_compras_cabecera.id_sire. Import reads the checkboxes back through
' that same index mapping and inserts ordinary documents before types 07 and 08, so notes can be
' compensated against invoices already stored. It then consolidates suppliers, fetches SUNAT
' addresses through the shared repository and reports every count in one message box.
Imports System.Globalization

Friend Class frmImportarSIRE
    Inherits Form

    ' Struct para pasar datos sin depender de filas DataRow
    Private Structure FilaSire
        ''' <summary>
        ''' Holds one proposal row copied out of its DataRow; IdSire is the proposal's id and is
        ''' stored later as id_sire, which is how later previews recognise the row as imported.
        ''' </summary>
        Public IdSire As String
        Public RazonSocial As String
        Public Ruc As String
        Public TipoDoc As String
        Public Serie As String
        Public Numero As String
        ''' <summary>
        ''' Dates are kept as yyyy-MM-dd text, or left Nothing when the source is null or
        ''' unparseable; FormatFecha and InsertarCompra both depend on that exact format.
        ''' </summary>
        Public FechaEmision As String
        Public FechaVence As String
        Public Moneda As String
        ''' <summary>
        ''' Amounts stay 0 when the source column is null or cannot be parsed, and InsertarCompra
        ''' treats a zero IgvTotal or TipoCambio as missing.
        ''' </summary>
        Public Total As Decimal
        Public TipoCambio As Decimal
        Public IgvTotal As Decimal
        Public OtrosTrib As Decimal
        Public DocModTipo As String
        Public DocModSerie As String
        Public DocModNumero As String
        ''' <summary>
        ''' True when IdSire was not among the already imported ids; it picks the grey or normal
        ''' views, the checkbox's initial value and the Estado text.
        ''' </summary>
        Public Seleccionado As Boolean
    End Structure

    ''' <summary>
    ''' Rebuilt on every preview; position i corresponds to grid row i+1, and btnImportar_Click uses
    ''' that mapping to read the checkboxes back.
    ''' </summary>
    Private _filas As New List(Of FilaSire)
    ''' <summary>
    ''' Number of rows handed to InsertarCompra in the current import; it is reset at the start of
    ''' each import and reported in the final message.
    ''' </summary>
    Private _importados As Integer = 0

    ''' <summary>
    ''' Views are created once on Load and shared by every cell; the grey pair is used for rows that
    ''' already exist in tbl_compras_cabecera.
    ''' </summary>
    Private _vHeader As SourceGrid.Cells.Views.ColumnHeader
    Private _vNormal As SourceGrid.Cells.Views.Cell
    Private _vDerecha As SourceGrid.Cells.Views.Cell
    Private _vGris As SourceGrid.Cells.Views.Cell
    Private _vGrisDer As SourceGrid.Cells.Views.Cell

    ''' <summary>
    ''' Shared, so a single repository is created lazily on first use and reused across imports and
    ''' across instances of the form.
    ''' </summary>
    Private Shared _repoProv As ProveedorRepository = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmImportarSIRE_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Order matters: ConfigurarCabecera assigns _vHeader, so the views must exist first.
        InicializarVistas()
        ConfigurarCabecera()
        CargarPeriodos()
    End Sub

    ' Crea vistas SourceGrid reutilizables (igual que frmOC)
    Private Sub InicializarVistas()
        _vHeader = SourceGridStyleHelper.ObtenerHeaderView()
        _vNormal = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleLeft)
        _vDerecha = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleRight)
        ' Variantes para filas no elegibles (ya importadas)
        _vGris = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleLeft)
        ' The grey views are separate instances, so changing their colours leaves _vNormal and
        ' _vDerecha untouched.
        _vGris.BackColor = Color.FromArgb(240, 240, 240)
        _vGris.ForeColor = Color.Gray
        _vGrisDer = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleRight)
        _vGrisDer.BackColor = Color.FromArgb(240, 240, 240)
        _vGrisDer.ForeColor = Color.Gray
    End Sub

    ' Define las 9 columnas en la fila 0 (headers)
    Private Sub ConfigurarCabecera()
        ' Redim to a single row drops any earlier data rows, which is why the empty-result path
        ' calls this to clear the preview.
        sgPreview.Redim(1, 9)
        sgPreview.FixedRows = 1

        ' Títulos y anchos: 0=✓ 1=Proveedor 2=TipoDoc 3=Numero 4=FechaEmision 5=FechaVence 6=Moneda 7=Total 8=Estado
        Dim titulos() As String = {"✓", "Proveedor", "T.Doc", "Documento",
                                   "F. Emisión", "F. Vcto.", "Mon.", "Total", "Estado"}
        ' A width of 0 leaves the column unset, so only column 1 is sized by the auto-stretch
        ' below.
        Dim anchos() As Integer = {28, 0, 55, 115, 88, 88, 45, 95, 88}
        For col As Integer = 0 To titulos.Length - 1
            Dim hCell As New SourceGrid.Cells.ColumnHeader(titulos(col))
            hCell.View = _vHeader
            sgPreview(0, col) = hCell
            If anchos(col) > 0 Then sgPreview.Columns(col).Width = anchos(col)
        Next
        ' La columna de proveedor (índice 1) recibe el espacio sobrante
        sgPreview.AutoStretchColumnsToFitWidth = True

        SourceGridStyleHelper.AplicarEstiloListado(sgPreview)
        sgPreview.Rows(0).Height = SourceGridStyleHelper.HeaderRowHeight
    End Sub

    Private Sub CargarPeriodos()
        cboPeriodo.Items.Clear()
        ' Sorted descending, so index 0 is the latest period and is selected by default.
        Dim ds As DataSet = BDTools.CargaDS("SELECT DISTINCT periodo FROM tbl_sire_propuesta_compras ORDER BY periodo DESC")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each r As DataRow In ds.Tables(0).Rows
                cboPeriodo.Items.Add(r("periodo").ToString())
            Next
        End If
        ' With no periods the index stays -1, and btnPrevisualizar_Click then returns without
        ' doing anything.
        If cboPeriodo.Items.Count > 0 Then cboPeriodo.SelectedIndex = 0
    End Sub

    ' Previsualiza documentos no duplicados del período seleccionado
    Private Sub btnPrevisualizar_Click(sender As Object, e As EventArgs) Handles btnPrevisualizar.Click
        If cboPeriodo.SelectedIndex < 0 Then Return

        Dim periodo As String = cboPeriodo.Text
        ' Cleared before querying, so an empty period leaves nothing behind for the import to pick
        ' up.
        _filas.Clear()

        ' Tax parts are summed in SQL with COALESCE, so a null part counts as zero; for example,
        ' parts 18, null and null give igv_total 18.
        Dim ds As DataSet = BDTools.CargaDS(
            "SELECT s.id, s.razon_social_proveedor, s.nro_doc_identidad, " &
            "s.tipo_cp, s.serie_cdp, s.nro_cp_inicial, " &
            "s.fecha_emision, s.fecha_vcto_pago, s.moneda, " &
            "s.total_cp, s.tipo_cambio, " &
            "COALESCE(s.igv_ipm_dg,0)+COALESCE(s.igv_ipm_dgng,0)+COALESCE(s.igv_ipm_dng,0) AS igv_total, " &
            "COALESCE(s.isc,0)+COALESCE(s.icbper,0)+COALESCE(s.otros_trib_cargos,0) AS otros_trib, " &
            "s.tipo_cp_modificado, s.serie_cp_modificado, s.nro_cp_modificado " &
            "FROM tbl_sire_propuesta_compras s " &
            "WHERE s.periodo = '" & periodo.Replace("'", "''") & "' " &
            "ORDER BY s.fecha_emision, s.razon_social_proveedor")

        ' Resets the grid to the header only and disables import, because _filas is already empty.
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then
            lblConteo.Text = "No se encontraron documentos para el período " & periodo
            btnImportar.Enabled = False
            ConfigurarCabecera()
            Return
        End If

        ' Cargar IDs SIRE ya registrados para no importar duplicados
        Dim importados As New HashSet(Of String)
        ' If this lookup fails the set stays empty and every row shows as new; duplicates are then
        ' stopped only by the existence check in InsertarCompra.
        Try
            Dim dsImp As DataSet = BDTools.CargaDS("SELECT id_sire FROM tbl_compras_cabecera WHERE id_sire IS NOT NULL")
            If dsImp IsNot Nothing AndAlso dsImp.Tables.Count > 0 Then
                For Each r As DataRow In dsImp.Tables(0).Rows
                    importados.Add(r("id_sire").ToString())
                Next
            End If
        Catch : End Try

        For Each r As DataRow In ds.Tables(0).Rows
            Dim f As New FilaSire()
            f.IdSire = r("id").ToString()
            f.RazonSocial = DbStr(r, "razon_social_proveedor")
            f.Ruc = DbStr(r, "nro_doc_identidad")
            f.TipoDoc = DbStr(r, "tipo_cp")
            f.Serie = DbStr(r, "serie_cdp")
            f.Numero = DbStr(r, "nro_cp_inicial")
            ' An empty or null currency defaults to PEN.
            f.Moneda = If(String.IsNullOrEmpty(DbStr(r, "moneda")), "PEN", DbStr(r, "moneda"))
            Dim feEmision As Date
            ' The value is parsed from its text form and re-emitted as yyyy-MM-dd; if parsing
            ' fails, FechaEmision stays Nothing and the insert falls back to CURDATE().
            If Not IsDBNull(r("fecha_emision")) AndAlso Date.TryParse(r("fecha_emision").ToString(), feEmision) _
               Then f.FechaEmision = feEmision.ToString("yyyy-MM-dd")
            Dim feVcto As Date
            If Not IsDBNull(r("fecha_vcto_pago")) AndAlso Date.TryParse(r("fecha_vcto_pago").ToString(), feVcto) _
               Then f.FechaVence = feVcto.ToString("yyyy-MM-dd")
            ' Invariant culture with NumberStyles.Any accepts forms such as "1,234.50", which
            ' becomes 1234.50; a failed parse sets Total to 0.
            If Not IsDBNull(r("total_cp")) Then Decimal.TryParse(r("total_cp").ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, f.Total)
            If Not IsDBNull(r("tipo_cambio")) Then Decimal.TryParse(r("tipo_cambio").ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, f.TipoCambio)
            ' DecParse writes straight into the structure field through ByRef, so no temporary
            ' variable is needed.
            DecParse(r, "igv_total", f.IgvTotal)
            DecParse(r, "otros_trib", f.OtrosTrib)
            f.DocModTipo = DbStr(r, "tipo_cp_modificado")
            f.DocModSerie = DbStr(r, "serie_cp_modificado")
            f.DocModNumero = DbStr(r, "nro_cp_modificado")
            ' Rows whose id already appears in id_sire start unchecked and grey.
            f.Seleccionado = Not importados.Contains(f.IdSire)
            _filas.Add(f)
        Next

        PintarGrid()

        ' The Importar button is enabled only when at least one row is new, even though the user
        ' can still change the checkboxes afterwards.
        Dim nuevos As Integer = _filas.Where(Function(x) x.Seleccionado).Count()
        lblConteo.Text = $"{_filas.Count} documentos en período {periodo}  |  {nuevos} nuevos por importar"
        btnImportar.Enabled = nuevos > 0
    End Sub

    Private Sub PintarGrid()
        ' Adds one to the row count for the fixed header row at index 0.
        Dim nfilas As Integer = _filas.Count + 1
        sgPreview.Redim(nfilas, 9)
        sgPreview.FixedRows = 1

        ' Headers are rewritten after Redim so the header row keeps its captions and view.
        Dim titulos() As String = {"✓", "Proveedor", "T.Doc", "Documento",
                                   "F. Emisión", "F. Vcto.", "Mon.", "Total", "Estado"}
        For col As Integer = 0 To titulos.Length - 1
            Dim hCell As New SourceGrid.Cells.ColumnHeader(titulos(col))
            hCell.View = _vHeader
            sgPreview(0, col) = hCell
        Next
        sgPreview.Rows(0).Height = SourceGridStyleHelper.HeaderRowHeight

        For i As Integer = 0 To _filas.Count - 1
            Dim fila As FilaSire = _filas(i)
            Dim gridRow As Integer = i + 1
            Dim sel As Boolean = fila.Seleccionado
            ' Vistas según estado disponible
            Dim vC As SourceGrid.Cells.Views.Cell = If(sel, _vNormal, _vGris)
            Dim vD As SourceGrid.Cells.Views.Cell = If(sel, _vDerecha, _vGrisDer)

            ' The checkbox starts with the row's state; import later reads this cell's value, not
            ' Seleccionado.
            Dim cbEl As New SourceGrid.Cells.CheckBox(Nothing, sel)
            sgPreview(gridRow, 0) = cbEl

            Dim cP As New SourceGrid.Cells.Cell(fila.RazonSocial) : cP.View = vC
            sgPreview(gridRow, 1) = cP

            Dim cTd As New SourceGrid.Cells.Cell(fila.TipoDoc) : cTd.View = vC
            sgPreview(gridRow, 2) = cTd

            ' Serie and Numero are joined with a hyphen, so F001 and 123 appear as F001-123.
            Dim cNum As New SourceGrid.Cells.Cell($"{fila.Serie}-{fila.Numero}") : cNum.View = vC
            sgPreview(gridRow, 3) = cNum

            Dim cFE As New SourceGrid.Cells.Cell(FormatFecha(fila.FechaEmision)) : cFE.View = vC
            sgPreview(gridRow, 4) = cFE

            Dim cFV As New SourceGrid.Cells.Cell(FormatFecha(fila.FechaVence)) : cFV.View = vC
            sgPreview(gridRow, 5) = cFV

            Dim cMon As New SourceGrid.Cells.Cell(fila.Moneda) : cMon.View = vC
            sgPreview(gridRow, 6) = cMon

            ' Formatted with the current culture's separators; 1234.5 shows as 1,234.50 when the
            ' separators are comma and dot.
            Dim cTotal As New SourceGrid.Cells.Cell(fila.Total.ToString("#,##0.00")) : cTotal.View = vD
            sgPreview(gridRow, 7) = cTotal

            Dim cEstado As New SourceGrid.Cells.Cell(If(sel, "Nuevo", "Ya importado")) : cEstado.View = vC
            sgPreview(gridRow, 8) = cEstado

            sgPreview.Rows(gridRow).Height = SourceGridStyleHelper.DataRowHeight
        Next

        ' Cell sizes are fitted only after every row has been filled.
        sgPreview.AutoSizeCells()
    End Sub

    ''' <summary>
    ''' Every error is logged and swallowed, so a single failing row does not stop the import loop.
    ''' </summary>
    Private Sub InsertarCompra(f As FilaSire, inv As CultureInfo)
        Try
            ' Document identity here is type, series, number and RUC, with a null RUC compared as
            ' empty text; any existing match makes the method return without inserting.
            Dim existe As Object = DatabaseHelper.ExecuteScalar(
                "SELECT COUNT(*) FROM tbl_compras_cabecera WHERE tipo_doc=@td AND serie=@se AND numero=@nu AND COALESCE(ruc_proveedor,'')=@ruc",
                MySqlParameterHelper.CreateParameter("@td", f.TipoDoc),
                MySqlParameterHelper.CreateParameter("@se", f.Serie),
                MySqlParameterHelper.CreateParameter("@nu", f.Numero),
                MySqlParameterHelper.CreateParameter("@ruc", If(f.Ruc, "")))
            If existe IsNot Nothing AndAlso Convert.ToInt64(existe) > 0 Then Return

            Dim razon As String = f.RazonSocial
            Dim ruc As String = If(f.Ruc, "")
            ' Only the placeholder changes: @fe is always passed, but the SQL uses CURDATE() when
            ' no emission date was parsed.
            Dim fEmision As String = If(Not String.IsNullOrEmpty(f.FechaEmision),
                                        "@fe", "CURDATE()")
            Dim fVence As String = If(Not String.IsNullOrEmpty(f.FechaVence),
                                     "@fv", "NULL")
            ' Inlined as a literal rounded to three decimals with invariant formatting, for
            ' example 3.7456 becomes 3.746; a rate of 0 or less is stored as NULL.
            Dim tc As String = If(f.TipoCambio > 0, f.TipoCambio.ToString("0.000", inv), "NULL")
            ' When no IGV came from the source it is derived from the total; for Total 118.00, 118
            ' - 118/1.18 = 18.00, so igv is 18.00.
            Dim igv As Decimal = If(f.IgvTotal > 0, f.IgvTotal,
                                    Math.Round(f.Total - (f.Total / 1.18D), 2))
            ' Continuing the example with OtrosTrib 0, the subtotal is 118 - 18 - 0 = 100.00.
            Dim subT As Decimal = f.Total - igv - f.OtrosTrib
            Dim fmt As Func(Of Decimal, String) = Function(v As Decimal) v.ToString("0.00", inv)
            ' Empty modified-document fields become NULL; otherwise they bind to @mt, @ms and @mn.
            Dim modTipo As String = If(String.IsNullOrEmpty(f.DocModTipo), "NULL", "@mt")
            Dim modSerie As String = If(String.IsNullOrEmpty(f.DocModSerie), "NULL", "@ms")
            Dim modNum As String = If(String.IsNullOrEmpty(f.DocModNumero), "NULL", "@mn")

            ' Resolver/crear proveedor en la tabla maestra según el RUC del documento
            Dim idProv As Integer = ObtenerIdProveedor(f.Ruc, f.RazonSocial)
            ' A provider id of 0 means unresolved and is stored as NULL, which leaves the row for
            ' EnlazarComprasSinProveedor to handle later.
            Dim idProvSql As String = If(idProv > 0, idProv.ToString(), "NULL")

            ' INSERT IGNORE lets the database skip a row it rejects as a duplicate instead of
            ' raising an error; each new row starts with estado PENDIENTE and origen SIRE.
            ' ExecuteScalar's result is ignored.
            DatabaseHelper.ExecuteScalar(
                "INSERT IGNORE INTO tbl_compras_cabecera (" &
                "id_proveedor, razon_social, ruc_proveedor, tipo_doc, serie, numero, " &
                "fecha_emision, fecha_vencimiento, moneda, tipo_cambio, " &
                "subtotal, igv, otros_trib, total, " &
                "estado, origen, id_sire, " &
                "doc_mod_tipo, doc_mod_serie, doc_mod_numero, usuario_alta" &
                ") VALUES (" &
                idProvSql & ", " &
                "@razon, @ruc, @td, " &
                "@se, @nu, " &
                fEmision & ", " &
                fVence & ", " &
                "@mon, " & tc & ", " &
                "@sub, @igv, @otr, @tot, " &
                "'PENDIENTE', 'SIRE', @ids, " &
                modTipo & ", " & modSerie & ", " & modNum & ", " &
                "@usr)",
                MySqlParameterHelper.CreateParameter("@razon", razon),
                MySqlParameterHelper.CreateParameter("@ruc", ruc),
                MySqlParameterHelper.CreateParameter("@td", f.TipoDoc),
                MySqlParameterHelper.CreateParameter("@se", f.Serie),
                MySqlParameterHelper.CreateParameter("@nu", f.Numero),
                MySqlParameterHelper.CreateParameter("@fe", If(f.FechaEmision, "")),
                MySqlParameterHelper.CreateParameter("@fv", If(f.FechaVence, "")),
                MySqlParameterHelper.CreateParameter("@mon", f.Moneda),
                MySqlParameterHelper.CreateParameter("@sub", fmt(subT)),
                MySqlParameterHelper.CreateParameter("@igv", fmt(igv)),
                MySqlParameterHelper.CreateParameter("@otr", fmt(f.OtrosTrib)),
                MySqlParameterHelper.CreateParameter("@tot", fmt(f.Total)),
                MySqlParameterHelper.CreateParameter("@ids", f.IdSire),
                MySqlParameterHelper.CreateParameter("@mt", If(f.DocModTipo, "")),
                MySqlParameterHelper.CreateParameter("@ms", If(f.DocModSerie, "")),
                MySqlParameterHelper.CreateParameter("@mn", If(f.DocModNumero, "")),
                MySqlParameterHelper.CreateParameter("@usr", BDTools._usuarioLogueado))
        Catch ex As Exception
            EventLogHelper.LogError("ImportarSIRE: error al insertar compra", ex)
        End Try
    End Sub

    ' Devuelve el id_proveedor del maestro para el RUC dado; lo crea como
    ' desconocido si no existe. Devuelve 0 si no se pudo resolver.
    Private Function ObtenerIdProveedor(ruc As String, razon As String) As Integer
        ' A blank RUC skips the repository entirely and returns 0.
        If String.IsNullOrWhiteSpace(ruc) Then Return 0
        Try
            ' The repository is created lazily here too, so this works before btnImportar_Click
            ' reaches its consolidation step.
            If _repoProv Is Nothing Then _repoProv = New ProveedorRepository()
            Return _repoProv.ObtenerOCrearId(ruc, razon)
        Catch ex As Exception
            EventLogHelper.LogError("ImportarSIRE: error al resolver proveedor", ex, ruc)
            Return 0
        End Try
    End Function

    ' Intenta compensar una NC contra la factura original ya registrada.
    Private Sub CompensarNCconFactura(f As FilaSire, inv As CultureInfo,
                                      ByRef compensados As Integer,
                                      pendientes As List(Of String))
        ' Buscar la NC ya registrada por tipo, serie, número y RUC
        Dim idObj As Object = Nothing
        ' The note is looked up by type, series, number and RUC, and LIMIT 1
        ' takes the first match. This only finds a row because InsertarCompra for this note runs
        ' just before.
        Try
            idObj = DatabaseHelper.ExecuteScalar(
                "SELECT id FROM tbl_compras_cabecera " &
                "WHERE tipo_doc=@td AND serie=@se " &
                "AND numero=@nu AND COALESCE(ruc_proveedor,'')=@ruc LIMIT 1",
                MySqlParameterHelper.CreateParameter("@td", f.TipoDoc),
                MySqlParameterHelper.CreateParameter("@se", f.Serie),
                MySqlParameterHelper.CreateParameter("@nu", f.Numero),
                MySqlParameterHelper.CreateParameter("@ruc", If(f.Ruc, "")))
        Catch ex As Exception
            EventLogHelper.LogError("ImportarSIRE: error al buscar NC", ex)
            idObj = Nothing
        End Try

        ' No matching row, or a lookup error, adds the note to the pending list instead of
        ' compensating it.
        If idObj Is Nothing OrElse IsDBNull(idObj) Then
            pendientes.Add($"  • NC {f.Serie}-{f.Numero} no registrada en BD (omitida)")
            Return
        End If

        Dim idNC As Integer = Convert.ToInt32(idObj)
        ' CompensacionHelper decides whether the note is compensated; its Obs text is shown to the
        ' user when it is not.
        Dim res = CompensacionHelper.CompensarNC(idNC, BDTools._usuarioLogueado)

        If res.Compensado Then
            compensados += 1
        Else
            ' The line names both the note and the document it modifies, followed by the helper's
            ' reason.
            pendientes.Add($"  • NC {f.Serie}-{f.Numero} → {f.DocModSerie}-{f.DocModNumero}: {res.Obs}")
        End If
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ' Importa las filas con checkbox activo en tbl_compras_cabecera
    Private Async Sub btnImportar_Click(sender As Object, e As EventArgs) Handles btnImportar.Click
        ' Counters and lists start fresh on each click.
        _importados = 0
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim compensados As Integer = 0
        Dim pendientesNC As New List(Of String)

        ' Leer selección directamente desde el grid
        Dim filasSeleccionadas As New List(Of FilaSire)
        For i As Integer = 0 To _filas.Count - 1
            ' Grid row i+1 maps to _filas(i); a cell that is not a checkbox is treated as
            ' unchecked.
            Dim cb = TryCast(sgPreview(i + 1, 0), SourceGrid.Cells.CheckBox)
            If cb IsNot Nothing AndAlso CBool(CType(cb, SourceGrid.Cells.Cell).Value) Then
                filasSeleccionadas.Add(_filas(i))
            End If
        Next

        ' Fase 1: documentos que NO son NC
        For Each f As FilaSire In filasSeleccionadas.Where(Function(x) x.TipoDoc <> "07" AndAlso x.TipoDoc <> "08")
            InsertarCompra(f, inv)
            _importados += 1
        Next

        ' Fase 2: NC y ND (tipo_doc=07/08) — insertar; las NC (07) se compensan automáticamente
        For Each f In filasSeleccionadas.Where(Function(x) x.TipoDoc = "07" OrElse x.TipoDoc = "08")
            InsertarCompra(f, inv)
            _importados += 1
            ' Only type 07 notes that carry both a modified series and number are compensated;
            ' type 08 rows are just inserted.
            If f.TipoDoc = "07" AndAlso Not String.IsNullOrEmpty(f.DocModSerie) AndAlso
               Not String.IsNullOrEmpty(f.DocModNumero) Then
                CompensarNCconFactura(f, inv, compensados, pendientesNC)
            End If
        Next

        ' CONSOLIDAR PROVEEDORES maestros a partir de lo importado (SQL, sin red)
        Dim provNuevos As Integer = 0
        Dim provActualizados As Integer = 0
        Dim pendientesSinEnlace As Integer = 0
        Try
            If _repoProv Is Nothing Then _repoProv = New ProveedorRepository()
            ' The three consolidation calls run in sequence inside one Try, so an exception in one
            ' skips the remaining calls and keeps the earlier counts.
            provNuevos = _repoProv.RecuperarRucDesdeSire()
            provActualizados = _repoProv.ImportarProveedoresDesdeCompras()
            pendientesSinEnlace = _repoProv.EnlazarComprasSinProveedor()
        Catch ex As Exception
            EventLogHelper.LogError("ImportarSIRE: error al consolidar proveedores", ex)
        End Try

        ' DIRECCIONES vía SUNAT (aparte, con API; enriquece los proveedores
        ' recién dados de alta/actualizados que aún no tienen dirección).
        Dim provConDir As Integer = 0
        Dim provSinResp As Integer = 0
        Try
            ' Item1 counts providers updated with an address and Item2 counts those with no usable
            ' answer; a failure here leaves both at 0.
            Dim resEnr = Await EnriquecerProveedoresNuevosAsync()
            provConDir = resEnr.Item1
            provSinResp = resEnr.Item2
        Catch ex As Exception
            EventLogHelper.LogError("ImportarSIRE: error al enriquecer proveedores con SUNAT", ex)
        End Try

        ' Construir mensaje con notas de compensación
        Dim msg As String = $"Se importaron {_importados} documentos desde SIRE."
        ' Each summary line is appended only when its count is positive.
        If compensados > 0 Then
            msg &= $"{Environment.NewLine}✔ {compensados} Nota(s) de Crédito compensadas automáticamente."
        End If
        If provNuevos > 0 Then
            msg &= $"{Environment.NewLine}🔎 RUC recuperados del SIRE en documentos que lo tenían vacío: {provNuevos}."
        End If
        If provActualizados > 0 Then
            msg &= $"{Environment.NewLine}➕ Proveedores nuevos dados de alta en la maestra: {provActualizados}."
        End If
        If pendientesSinEnlace > 0 Then
            msg &= $"{Environment.NewLine}🔗 Documentos enlazados a su proveedor: {pendientesSinEnlace}."
        End If
        If provConDir > 0 OrElse provSinResp > 0 Then
            msg &= $"{Environment.NewLine}🌐 Proveedores enriquecidos con SUNAT: {provConDir} ok, {provSinResp} sin respuesta."
        End If
        ' Se listan los documentos que quedaron sin proveedor enlazado,
        ' agrupados por motivo, para que el usuario los revise.
        Try
            ' Failures while counting unlinked documents are only logged, so the message is still
            ' shown.
            Dim nSin As Integer = _repoProv.ContarComprasSinEnlazar()
            If nSin > 0 Then
                msg &= $"{Environment.NewLine}⚠ Quedan {nSin} documento(s) sin proveedor enlazado:"
                Dim dtMot = _repoProv.ContarNoEnlazables()
                If dtMot IsNot Nothing Then
                    For Each rM As DataRow In dtMot.Rows
                        msg &= $"{Environment.NewLine}     • {rM("motivo")}: {Convert.ToInt32(rM("docs"))}"
                    Next
                End If
            End If
        Catch ex As Exception
            EventLogHelper.LogError("ImportarSIRE: error al contar pendientes de enlace", ex)
        End Try
        If pendientesNC.Count > 0 Then
            ' At most 10 pending notes are listed; for 13 notes, ten lines appear followed by
            ' "...y 3 más".
            msg &= $"{Environment.NewLine}⚠ {pendientesNC.Count} NC sin factura de origen en CxPagar (compensar manualmente):" &
                   Environment.NewLine & String.Join(Environment.NewLine, pendientesNC.Take(10))
            If pendientesNC.Count > 10 Then msg &= $"{Environment.NewLine}...y {pendientesNC.Count - 10} más."
        End If
        ' The warning icon is used only when there are notes left to compensate by hand; the
        ' dialog then closes with OK.
        MessageBox.Show(msg, "Importación completada", MessageBoxButtons.OK,
                        If(pendientesNC.Count > 0, MessageBoxIcon.Warning, MessageBoxIcon.Information))
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ' Enriquece con SUNAT los proveedores que quedaron sin dirección y los
    ' actualiza. Devuelve (conDireccion, sinRespuesta). No bloquea la UI
    ' (await) y no falla toda la operación ante un error puntual.
    Private Async Function EnriquecerProveedoresNuevosAsync() As Task(Of Tuple(Of Integer, Integer))
        ' Any exception thrown while listing providers reaches the caller's Catch, which leaves
        ' both counts at 0.
        If _repoProv Is Nothing Then _repoProv = New ProveedorRepository()
        Dim dtProv As DataTable = _repoProv.ListarSinDireccion()
        If dtProv Is Nothing OrElse dtProv.Rows.Count = 0 _
           Then Return Tuple.Create(0, 0)

        Dim conDir As Integer = 0
        Dim sinResp As Integer = 0
        For Each fila As DataRow In dtProv.Rows
            Dim idProv As Integer = Convert.ToInt32(fila("id_proveedor"))
            Dim ruc As String = fila("rfc").ToString().Trim()
            Try
                ' Providers are queried one at a time, awaiting each call in turn; the RUC comes
                ' from the rfc column, trimmed.
                Dim info As RucApiClient.RucInfo = Await RucApiClient.ConsultarAsync(ruc)
                If info IsNot Nothing AndAlso info.Exitoso Then
                    ' The complete address is preferred, and the fiscal address is used when the
                    ' complete one is empty.
                    _repoProv.ActualizarDesdeSunat(idProv, info.RazonSocial,
                        If(Not String.IsNullOrEmpty(info.DireccionCompleta), info.DireccionCompleta, info.DireccionFiscal))
                    conDir += 1
                Else
                    sinResp += 1
                End If
            Catch
                ' Any exception for a single provider is counted as no response, and the loop
                ' moves on to the next one.
                sinResp += 1
            End Try
        Next
        Return Tuple.Create(conDir, sinResp)
    End Function

    ' ── Helpers estáticos ────────────────────────────────────────────────────

    Private Shared Function FormatFecha(ymd As String) As String
        ' Accepts only the yyyy-MM-dd text produced by the preview and turns it into dd/MM/yyyy;
        ' empty or Nothing gives an empty cell.
        If String.IsNullOrEmpty(ymd) Then Return ""
        Dim f As Date
        If Date.TryParseExact(ymd, "yyyy-MM-dd", CultureInfo.InvariantCulture,
                              DateTimeStyles.None, f) Then Return f.ToString("dd/MM/yyyy")
        ' Text in any other format is shown unchanged.
        Return ymd
    End Function

    Private Shared Function DbStr(row As DataRow, col As String) As String
        ' DBNull becomes an empty string and other values are trimmed, so callers can test with
        ' IsNullOrEmpty.
        Return If(IsDBNull(row(col)), "", row(col).ToString().Trim())
    End Function

    Private Shared Sub DecParse(row As DataRow, col As String, ByRef dest As Decimal)
        ' A null value leaves dest unchanged, while a failed parse sets it to 0, since TryParse
        ' always writes its result.
        If Not IsDBNull(row(col)) Then Decimal.TryParse(row(col).ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, dest)
    End Sub
End Class
