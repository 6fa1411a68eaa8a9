Imports RalraLio.DatabaseHelper
Imports RalraLio.MessageBoxEffects
Imports RalraLio.EventLogHelper

' Formulario de búsqueda estilo ERP: el usuario escribe parte del código o de la
' descripción y elige el producto de una grilla. Devuelve el producto seleccionado
' como objeto Producto (ProductoSeleccionado) cuando el diálogo se acepta (OK).
Public Class frmBuscarProducto

    Private _productoSeleccionado As Producto

    ''' <summary>
    ''' Texto con el que se pre-carga el cuadro de búsqueda al abrir el diálogo.
    ''' Si tiene un valor, se busca automáticamente al abrir,
    ''' y si sólo hay un resultado se preselecciona para permitir ENTER rápido.
    ''' </summary>
    Public Property FiltroInicial As String = String.Empty

    ''' <summary>
    ''' Producto elegido por el usuario. Nulo si el diálogo se canceló.
    ''' </summary>
    Public ReadOnly Property ProductoSeleccionado As Producto
        Get
            Return _productoSeleccionado
        End Get
    End Property

    Private Sub frmBuscarProducto_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
        Catch
        End Try

        ConfigurarDataGridView()

        ' Si el control que invocó al buscador ya contenía texto, realizamos la búsqueda
        ' automáticamente y, si hay un único resultado, lo preseleccionamos.
        If Not String.IsNullOrWhiteSpace(FiltroInicial) Then
            ' The trimmed text is both shown and used as the filter, so a repeated Buscar click
            ' repeats the same search.
            txtBuscar.Text = FiltroInicial.Trim()
            CargarProductos(FiltroInicial.Trim())
            ' AllowUserToAddRows is off, so a count of 1 means exactly one result and no
            ' placeholder row.
            If dgvProductos.Rows.Count = 1 Then
                dgvProductos.Rows(0).Selected = True
            End If
        Else
            CargarProductos()
        End If

        ' Focus returns to the search box with its text selected, so typing replaces it.
        txtBuscar.SelectAll()
        txtBuscar.Focus()
    End Sub

    Private Sub ConfigurarDataGridView()
        dgvProductos.AutoGenerateColumns = True
        With dgvProductos
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' SeleccionarProducto reads only SelectedRows(0).
            .MultiSelect = False
            .RowHeadersVisible = False
            ' This overrides the designer's Fill mode; FormatearGrid then sets only descripcion to
            ' Fill.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(248, 250, 252)
        End With
    End Sub

    Private Sub FormatearGrid()
        If dgvProductos.Columns.Count = 0 Then Return

        Dim encabezados As New Dictionary(Of String, String)() From {
            {"id_producto", "ID"},
            {"codigo", "Código"},
            {"descripcion", "Descripción"},
            {"unidad_medida", "Unidad"},
            {"precio_compra", "Precio compra"},
            {"iva_porcentaje", "% IGV"}
        }

        For Each col As DataGridViewColumn In dgvProductos.Columns
            If encabezados.ContainsKey(col.Name) Then
                col.HeaderText = encabezados(col.Name)
            End If
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        ' Ocultamos el ID interno y la descripción la estiramos al ancho disponible
        If dgvProductos.Columns.Contains("id_producto") Then
            dgvProductos.Columns("id_producto").Visible = False
        End If

        If dgvProductos.Columns.Contains("descripcion") Then
            With dgvProductos.Columns("descripcion")
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .FillWeight = 100
                .MinimumWidth = 220
            End With
        End If

        ' N2 only changes the display. SeleccionarProducto reads the cell Value, so the full
        ' precision reaches Producto.
        For Each columnaNumerica As String In {"precio_compra", "iva_porcentaje"}
            If dgvProductos.Columns.Contains(columnaNumerica) Then
                With dgvProductos.Columns(columnaNumerica).DefaultCellStyle
                    .Alignment = DataGridViewContentAlignment.MiddleRight
                    .Format = "N2"
                End With
            End If
        Next

        If dgvProductos.Columns.Contains("unidad_medida") Then
            dgvProductos.Columns("unidad_medida").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If

        ' Precio de compra en 0 significa que el artículo no tiene costo cargado:
        ' mostramos el 0 resaltado para que quede a criterio del usuario proponer el
        ' costo; al agregar la línea a la orden se exigirá ingresarlo explícitamente.
        If dgvProductos.Columns.Contains("precio_compra") Then
            For Each fila As DataGridViewRow In dgvProductos.Rows
                Dim valorCosto = fila.Cells("precio_compra").Value
                ' Null or DBNull costs are left unmarked; only an actual 0 is highlighted.
                If valorCosto IsNot Nothing AndAlso Not Convert.IsDBNull(valorCosto) _
                        AndAlso Convert.ToDecimal(valorCosto) = 0D Then
                    fila.Cells("precio_compra").Style.ForeColor = Color.FromArgb(192, 57, 43)
                    fila.Cells("precio_compra").ToolTipText = "Sin costo estándar ni promedio: deberá escribir el precio en la orden."
                End If
            Next
        End If
    End Sub

    Private Sub CargarProductos(Optional filtro As String = "")
        Try
            ' Clearing removes the designer columns. With AutoGenerateColumns on, the grid
            ' rebuilds its columns from the query aliases (id_producto, codigo, and so on).
            ' FormatearGrid and SeleccionarProducto look cells up by those names, so renaming an
            ' alias breaks both.
            dgvProductos.Columns.Clear()

            ' Precio de compra = costo estándar del artículo; si está en cero se toma
            ' el costo promedio del stock en el almacén actual (o, a falta de éste, en
            ' cualquier almacén).
            Dim query As String = "SELECT a.id AS id_producto, " &
                       "       a.id AS codigo, " &
                       "       a.descripcion, " &
                       "       IFNULL(m.abreviatura, '') AS unidad_medida, " &
                       "       IFNULL(NULLIF(a.costo_estandar, 0), " &
                       "              IFNULL((SELECT s.c_Promedio FROM tbl_stock s " &
                       "                       WHERE s.id_articulo = a.id AND IFNULL(s.c_Promedio, 0) > 0 " &
                       "                       ORDER BY (s.id_almacen = @id_almacen) DESC, s.c_Promedio DESC " &
                       "                       LIMIT 1), 0)) AS precio_compra, " &
                       "       IFNULL((SELECT t.Factor FROM tbl_taxes t " &
                       "                WHERE t.id_taxes = a.id_tax ORDER BY t.id DESC LIMIT 1), 18) AS iva_porcentaje " &
                       "FROM tbl_articulos a " &
                       "LEFT JOIN tbl_umedida m ON a.UMedida = m.id " &
                       "WHERE a.estado = 1"

            If Not String.IsNullOrEmpty(filtro) Then
                query += " AND (a.id LIKE @filtro OR a.descripcion LIKE @filtro)"
            End If

            ' At most 500 rows, ordered by description, so further matches are not listed.
            query += " ORDER BY a.descripcion LIMIT 500"

            Dim parametros As New List(Of MySql.Data.MySqlClient.MySqlParameter)()
            parametros.Add(MySqlParameterHelper.CreateIntParameter("@id_almacen", Conexion.id_almacen))
            If Not String.IsNullOrEmpty(filtro) Then
                ' Wrapping in % makes this a contains match. Any % or _ the user types also acts
                ' as a LIKE wildcard.
                parametros.Add(MySqlParameterHelper.CreateStringParameter("@filtro", $"%{filtro}%"))
            End If

            Dim tabla As DataTable
            Try
                tabla = ExecuteQuery(query, parametros.ToArray())
            Catch exSql As Exception
                ' SI LA CONSULTA PRINCIPAL FALLA (estructura incompatible, permisos,
                ' tablas faltantes, etc.) reintentamos con una versión mínima y más
                ' tolerante. Devolvemos el costo como 0 pero al menos listamos los
                ' artículos activos con su UOM y vemos los datos en el datagrid.
                EventLogHelper.LogError(
                    "frmBuscarProducto: falló la consulta principal de productos, " &
                    "se usó el respaldo con costo 0", exSql, query)
                Main.LblMensaje.ShowMessageToolsTrip(
                    "No se pudo leer el costo de los artículos; se listan con costo 0. Revise el log.",
                    MessageBoxEffects.MessageType.Warning)

                ' Every row here has cost 0 and tax 18, so FormatearGrid highlights every cost
                ' cell. It has no @id_almacen parameter because this query does not use it.
                Dim sqlFallback As String = "SELECT a.id AS id_producto, " &
                    "a.id AS codigo, " &
                    "a.descripcion, " &
                    "IFNULL(m.abreviatura, '') AS unidad_medida, " &
                    "0 AS precio_compra, " &
                    "18 AS iva_porcentaje " &
                    "FROM tbl_articulos a " &
                    "LEFT JOIN tbl_umedida m ON a.UMedida = m.id " &
                    "WHERE a.estado = 1"
                Dim paramFallback As MySql.Data.MySqlClient.MySqlParameter() = {}
                If Not String.IsNullOrEmpty(filtro) Then
                    sqlFallback += " AND (a.id LIKE @filtro OR a.descripcion LIKE @filtro)"
                    paramFallback = {MySqlParameterHelper.CreateStringParameter("@filtro", $"%{filtro}%")}
                End If
                sqlFallback += " ORDER BY a.descripcion LIMIT 500"
                tabla = ExecuteQuery(sqlFallback, paramFallback)
            End Try

            dgvProductos.DataSource = tabla
            FormatearGrid()
        Catch ex As Exception
            ' The filter is logged as context so the failing search can be reproduced.
            EventLogHelper.LogError("Error al cargar productos (buscador)", ex, filtro)
            Main.LblMensaje.ShowMessageToolsTrip($"Error al cargar productos: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        CargarProductos(txtBuscar.Text.Trim())
    End Sub

    Private Sub txtBuscar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtBuscar.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            btnBuscar.PerformClick()
            ' This stops the TextBox from processing the Enter key any further after the search
            ' runs.
            e.Handled = True
        End If
    End Sub

    Private Sub btnSeleccionar_Click(sender As Object, e As EventArgs) Handles btnSeleccionar.Click
        SeleccionarProducto()
    End Sub

    Private Sub SeleccionarProducto()
        If dgvProductos.SelectedRows.Count > 0 Then
            Try
                Dim fila As DataGridViewRow = dgvProductos.SelectedRows(0)
                Dim idProducto As Integer = 0
                ' A cell that fails to parse leaves the value at 0. A non-numeric id therefore
                ' becomes "0" in IdProducto.
                Integer.TryParse(GetSafeString(fila.Cells("id_producto").Value), idProducto)
                Dim precioCompra As Decimal = 0D
                ' Value.ToString and Decimal.TryParse both use the current culture, so a decimal
                ' round-trips.
                Decimal.TryParse(GetSafeString(fila.Cells("precio_compra").Value), precioCompra)
                Dim ivaPorcentaje As Decimal = 0D
                Decimal.TryParse(GetSafeString(fila.Cells("iva_porcentaje").Value), ivaPorcentaje)

                ' This is set only on a successful selection, so ProductoSeleccionado stays
                ' Nothing on cancel or error.
                _productoSeleccionado = New Producto() With {
                    .IdProducto = CStr(idProducto),
                    .Codigo = GetSafeString(fila.Cells("codigo").Value),
                    .Descripcion = GetSafeString(fila.Cells("descripcion").Value),
                    .UnidadMedida = GetSafeString(fila.Cells("unidad_medida").Value),
                    .PrecioCompra = precioCompra,
                    .IVAPorcentaje = ivaPorcentaje
                }

                ' Callers should check for OK before reading ProductoSeleccionado.
                DialogResult = DialogResult.OK
                Close()
            Catch ex As Exception
                EventLogHelper.LogError("Error al seleccionar producto", ex, Nothing)
                Main.LblMensaje.ShowMessageToolsTrip($"Error al seleccionar producto: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            End Try
        Else
            Main.LblMensaje.ShowMessageToolsTrip("Por favor seleccione un producto de la lista.", MessageBoxEffects.MessageType.Warning)
        End If
    End Sub

    Private Function GetSafeString(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString()
    End Function

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub dgvProductos_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProductos.CellDoubleClick
        ' RowIndex is -1 for the column header, so double-clicking a header does not select.
        If e.RowIndex >= 0 Then
            SeleccionarProducto()
        End If
    End Sub

    Private Sub dgvProductos_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvProductos.KeyDown
        ' Enter selects the highlighted row only when one exists; otherwise the key is left to the
        ' grid.
        If e.KeyCode = Keys.Enter AndAlso dgvProductos.SelectedRows.Count > 0 Then
            SeleccionarProducto()
            e.Handled = True
        End If
    End Sub

End Class
