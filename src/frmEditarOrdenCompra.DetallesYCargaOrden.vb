Imports System.Globalization
Imports System.Linq
Imports System.Windows.Forms
Imports SourceGrid
Imports SourceGrid.Cells
Imports SourceGrid.Cells.Controllers
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Data

Partial Public Class frmEditarOrdenCompra
    Inherits DockContent

    ' --- IMPORTACIONES ---

    ' --- CONTROL DE ELIMINACIONES ---

    ' =========================================================================
    '  ENCAPSULACIÓN DEL BINDINGSOURCE (evita Nothing)
    ' =========================================================================

    ''' <summary>
    ''' Devuelve la lista de detalles conectada al BindingSource.
    ''' Si está vacío o es Nothing, crea una nueva BindingList.
    ''' GARANTIZA que NUNCA retorna Nothing.
    ''' </summary>
    Private Function ObtenerListaDetalles() As System.ComponentModel.BindingList(Of DetalleOrden)
        ' Si el BindingSource tiene datos, devolverlos
        Dim lista = TryCast(_bindingSourceDetalles.DataSource, System.ComponentModel.BindingList(Of DetalleOrden))
        ' Any DataSource that is not a BindingList(Of DetalleOrden), including Nothing, is
        ' replaced with a new empty list, and that list becomes the DataSource. Callers can index
        ' the result without checking for Nothing.
        If lista Is Nothing Then
            ' Crear nueva lista si no existe (caso de datos legacy sin detalles)
            lista = New System.ComponentModel.BindingList(Of DetalleOrden)()
            _bindingSourceDetalles.DataSource = lista
        End If
        Return lista
    End Function

    ''' <summary>
    ''' Recarga el SourceGrid de detalles desde cero.
    ''' Reconstruye encabezados y llena filas proporcionales a la cantidad de detalles en lista.
    ''' Aplica sombreado alternado para mejorar legibilidad.
    ''' </summary>
    Private Sub RefrescarSourceGridDetalles()
        If sgDetalles Is Nothing Then Return
        _sgDetallesActualizando = True
        Try
            Dim lista = ObtenerListaDetalles()

            ' Limpiar y preparar el grid
            sgDetalles.Redim(0, 0)
            CrearEncabezadosSourceGridDetalles()

            ' Redimensionar para accommodar encabezados + datos
            sgDetalles.Redim(lista.Count + 1, TOTAL_COLUMNAS)

            ' Agregar cada detalle como fila
            For i As Integer = 0 To lista.Count - 1
                ' Grid row i + 1 shows list item i. The handlers undo this with rowIndex - 1.
                AgregarFilaSourceGrid(i + 1, lista(i))
            Next

            SourceGridStyleHelper.AplicarBanding(sgDetalles)

            ' Ajustar ancho automático
            Try
                ' A failure while sizing columns is swallowed so the grid still gets its banding
                ' and refresh.
                AjustarAnchoColumnasDetalles()
            Catch
            End Try

            ' Pintar filas alternadas para mejorar legibilidad
            SourceGridStyleHelper.PintarFilasAlternas(sgDetalles)

            sgDetalles.Refresh()

        Catch ex As Exception
            EventLogHelper.LogError("Error al refrescar SourceGrid de detalles", ex, Nothing)
        Finally
            ' The guard is released in Finally, so an error while building the grid cannot leave
            ' user edits permanently ignored.
            _sgDetallesActualizando = False
        End Try
    End Sub

    ''' <summary>
    ''' Agrega una fila individual al grid de detalles con estilos centralizados.
    ''' Las últimas columnas mantienen botón de eliminación.
    ''' </summary>
    Private Sub AgregarFilaSourceGrid(rowIndex As Integer, detalle As DetalleOrden)
        ' Read-only state is fixed when the cell is built. A change to _modoEdicion only shows
        ' after the grid is rebuilt.
        Dim esSoloLectura As Boolean = Not _modoEdicion

        ' Each handler captures this row's index at build time. After a line is removed, the grid
        ' must be rebuilt so the captured indexes match list positions again.
        Dim eventosNumericos As New CustomEvents()
        AddHandler eventosNumericos.ValueChanged, Sub(s, e)
                                                      ' The column number passed here must match a Case in
                                                      ' OnDetalleEditado, or the edit is only recalculated
                                                      ' and not stored.
                                                      OnDetalleEditado(rowIndex, COL_CANTIDAD)
                                                  End Sub

        Dim eventosPrecio As New CustomEvents()
        AddHandler eventosPrecio.ValueChanged, Sub(s, e)
                                                   OnDetalleEditado(rowIndex, COL_PRECIO)
                                               End Sub

        Dim eventosIva As New CustomEvents()
        AddHandler eventosIva.ValueChanged, Sub(s, e)
                                                OnDetalleEditado(rowIndex, COL_IVA)
                                            End Sub

        ' ── Col 0: Codigo (solo lectura) ──
        Dim cellCodigo As New Cell(detalle.CodigoProducto, GetType(String))
        cellCodigo.Editor.EnableEdit = False
        cellCodigo.View = SourceGridStyleHelper.ObtenerVistaLookup(DevAge.Drawing.ContentAlignment.MiddleLeft)
        sgDetalles(rowIndex, COL_PRODUCTO) = cellCodigo

        ' ── Col 1: Descripcion (Autocomplete en edicion) ──
        Dim cellDescripcion As New Cell(detalle.Descripcion, GetType(String))
        cellDescripcion.Editor.EnableEdit = Not esSoloLectura
        cellDescripcion.View = If(esSoloLectura, SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleLeft), SourceGridStyleHelper.ObtenerVistaLookup(DevAge.Drawing.ContentAlignment.MiddleLeft))

        ' The search controller is only attached in edit mode, so read-only rows never open the
        ' product dialog.
        If Not esSoloLectura Then
            ' En edicion: al editar la descripcion se abre busqueda de productos
            Dim eventosDescripcion As New CustomEvents()
            AddHandler eventosDescripcion.ValueChanged, Sub(s, e)
                                                            OnDescripcionEditada(rowIndex)
                                                        End Sub
            cellDescripcion.AddController(eventosDescripcion)
        End If
        sgDetalles(rowIndex, COL_DESCRIPCION) = cellDescripcion

        ' ── Col 2: Cant. x Caja (editable, decimal, nullable) ──
        Dim eventosCxC As New CustomEvents()
        AddHandler eventosCxC.ValueChanged, Sub(s, e)
                                                OnDetalleEditado(rowIndex, COL_CANT_CAJA)
                                            End Sub

        ' An empty Cant. x Caja stays empty in the cell instead of showing 0.
        Dim cellCxC As New Cell(If(detalle.CantidadPorCaja.HasValue, CObj(detalle.CantidadPorCaja.Value), Nothing), GetType(Decimal))
        cellCxC.Editor.EnableEdit = Not esSoloLectura
        cellCxC.View = If(esSoloLectura, SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleRight), SourceGridStyleHelper.ObtenerVistaEditable(DevAge.Drawing.ContentAlignment.MiddleRight))
        cellCxC.AddController(eventosCxC)
        sgDetalles(rowIndex, COL_CANT_CAJA) = cellCxC

        ' ── Col 3: Cant. (editable, decimal) ──
        Dim cellCantidad As New Cell(detalle.Cantidad, GetType(Decimal))
        cellCantidad.Editor.EnableEdit = Not esSoloLectura
        cellCantidad.View = If(esSoloLectura, SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleRight), SourceGridStyleHelper.ObtenerVistaEditable(DevAge.Drawing.ContentAlignment.MiddleRight))
        cellCantidad.AddController(eventosNumericos)
        sgDetalles(rowIndex, COL_CANTIDAD) = cellCantidad

        ' ── Col 4: UM (solo lectura) ──
        Dim cellUM As New Cell(detalle.UnidadMedida, GetType(String))
        cellUM.Editor.EnableEdit = False
        cellUM.View = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleCenter)
        sgDetalles(rowIndex, COL_UNIDAD) = cellUM

        ' ── Col 5: P. Unit (editable, decimal) ──
        Dim cellPrecio As New Cell(detalle.PrecioUnitario, GetType(Decimal))
        cellPrecio.Editor.EnableEdit = Not esSoloLectura
        cellPrecio.View = If(esSoloLectura, SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleRight), SourceGridStyleHelper.ObtenerVistaEditable(DevAge.Drawing.ContentAlignment.MiddleRight))
        cellPrecio.AddController(eventosPrecio)
        sgDetalles(rowIndex, COL_PRECIO) = cellPrecio

        ' ── Col 6: IVA% (editable, decimal) ──
        Dim cellIva As New Cell(detalle.IVAPorcentaje, GetType(Decimal))
        cellIva.Editor.EnableEdit = Not esSoloLectura
        cellIva.View = If(esSoloLectura, SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleRight), SourceGridStyleHelper.ObtenerVistaEditable(DevAge.Drawing.ContentAlignment.MiddleRight))
        cellIva.AddController(eventosIva)
        sgDetalles(rowIndex, COL_IVA) = cellIva

        ' ── Col 7: Total (solo lectura, calculado) ──
        Dim vTotal As Decimal = If(detalle.TotalLinea.HasValue, detalle.TotalLinea.Value, 0D)
        ' The total is stored as formatted text, so it is display only. Totals are always
        ' recomputed from the DetalleOrden, never read back from this cell.
        Dim cellTotal As New Cell(vTotal.ToString("N2"), GetType(String))
        cellTotal.Editor.EnableEdit = False
        cellTotal.View = SourceGridStyleHelper.ObtenerVistaTotal()
        sgDetalles(rowIndex, COL_TOTAL) = cellTotal

        ' ── Col 8: Eliminar ──
        Dim cellEliminar As New SourceGrid.Cells.Button("")
        SourceGridStyleHelper.EstilizarCellButton(cellEliminar)
        cellEliminar.ToolTipText = "Quitar esta línea de la orden"
        ' Usar el icono de minimizar (grid_quitar) que representa mejor borrar items
        Dim iconoEliminar As System.Drawing.Image = CargarIcono("grid_quitar.png")
        ' If the icon cannot be loaded, the button keeps no image but still removes the line.
        If iconoEliminar IsNot Nothing Then
            Dim viewBtn = TryCast(cellEliminar.View, SourceGrid.Cells.Views.Button)
            If viewBtn IsNot Nothing Then
                viewBtn.ElementImage = New DevAge.Drawing.VisualElements.Image() With {.Value = iconoEliminar}
                viewBtn.ImageAlignment = DevAge.Drawing.ContentAlignment.MiddleCenter
                viewBtn.ImageStretch = False  ' Mantiene tamaño nativo para que no se vea desproporcionado
            End If
        End If

        Dim eventoBoton As New SourceGrid.Cells.Controllers.Button()
        AddHandler eventoBoton.Executed, Sub(sender, args)
                                             EliminarFilaSourceGrid(rowIndex)
                                         End Sub
        cellEliminar.Controller.AddController(eventoBoton)
        sgDetalles(rowIndex, COL_ELIMINAR) = cellEliminar
    End Sub

    ''' <summary>
    ''' Maneja edición de una celda
    ''' </summary>
    Private Sub OnDetalleEditado(rowIndex As Integer, columna As Integer)
        If _sgDetallesActualizando Then Return

        Dim lista = ObtenerListaDetalles()
        ' Row 0 is the header row, so grid row 1 is list item 0.
        Dim detalleIndex As Integer = rowIndex - 1  ' Restamos 1 por los encabezados

        ' Ignores a stale row index that no longer matches a list item.
        If detalleIndex < 0 OrElse detalleIndex >= lista.Count Then Return

        Dim detalle As DetalleOrden = lista(detalleIndex)

        Try
            Select Case columna
                Case COL_CANTIDAD  ' Cantidad
                    ' Empty or unparseable text becomes 0; negative numbers are kept as typed.
                    detalle.Cantidad = ConvertirADecimal(sgDetalles(rowIndex, COL_CANTIDAD).Value)

                Case COL_CANT_CAJA  ' Cantidad x Caja (nullable)
                    ' Empty, unparseable, zero or negative values clear Cant. x Caja to Nothing.
                    detalle.CantidadPorCaja = ValorOpcionalDecimal(sgDetalles(rowIndex, COL_CANT_CAJA).Value)

                Case COL_PRECIO  ' Precio unitario
                    detalle.PrecioUnitario = ConvertirADecimal(sgDetalles(rowIndex, COL_PRECIO).Value)

                Case COL_IVA  ' IVA%
                    detalle.IVAPorcentaje = ConvertirADecimal(sgDetalles(rowIndex, COL_IVA).Value)
            End Select

            ' Recalcular y actualizar totales
            CalcularImportesDetalle(detalle)
            ' Writing the total cell raises ValueChanged, so the guard is raised around it to keep
            ' this method from re-entering itself.
            _sgDetallesActualizando = True
            Dim vTotalNuevo As Decimal = If(detalle.TotalLinea.HasValue, detalle.TotalLinea.Value, 0D)
            sgDetalles(rowIndex, COL_TOTAL).Value = vTotalNuevo.ToString("N2")
            sgDetalles.InvalidateRange(New Range(rowIndex, COL_TOTAL, rowIndex, COL_TOTAL))
            _sgDetallesActualizando = False
            ' Runs after the guard is cleared so order totals reflect the new line total.
            CalcularTotales()

        Catch ex As Exception
            ' Clears the guard if the exception happened between setting and clearing it.
            ' Otherwise every later edit on the grid would be ignored.
            _sgDetallesActualizando = False
            EventLogHelper.LogError("Error al editar detalle en SourceGrid", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Convierte el valor a Decimal opcional; vacío, inválido o no positivo devuelve Nothing.
    ''' </summary>
    Private Function ValorOpcionalDecimal(value As Object) As Decimal?
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        Dim texto As String = value.ToString().Trim()
        If texto.Length = 0 Then Return Nothing
        Dim v As Decimal
        ' NumberStyles.Any with the current culture accepts thousands separators, currency symbols
        ' and signs. In a culture with a comma as decimal separator, "1,5" parses as 1.5.
        If Not Decimal.TryParse(texto, NumberStyles.Any, CultureInfo.CurrentCulture, v) Then Return Nothing
        ' Only strictly positive values are kept: "0" and "-2" both give Nothing.
        Return If(v > 0D, CType(v, Decimal?), CType(Nothing, Decimal?))
    End Function

    ''' <summary>
    ''' Never throws on bad input. Nothing, DBNull and unparseable text all return 0D.
    ''' </summary>
    Private Function ConvertirADecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0D
        End If
        Dim result As Decimal
        result = 0D
        Decimal.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, result)
        Return result
    End Function

    ''' <summary>
    ''' Cuando el usuario edita la descripción directamente (escribiendo nombre, sin presionar lupa).
    ''' Abre automáticamente la búsqueda de productos para seleccionar.
    ''' </summary>
    Private Sub OnDescripcionEditada(rowIndex As Integer)
        If _sgDetallesActualizando Then Return

        Dim lista = ObtenerListaDetalles()
        Dim detalleIndex As Integer = rowIndex - 1
        If detalleIndex < 0 OrElse detalleIndex >= lista.Count Then Return

        Dim detalle As DetalleOrden = lista(detalleIndex)
        ' Convert.ToString turns Nothing into an empty string, which the next check treats as no
        ' change.
        Dim textoNuevo As String = Convert.ToString(sgDetalles(rowIndex, COL_DESCRIPCION).Value)

        ' Solo buscar si el texto cambió significativamente y tiene contenido
        If String.IsNullOrWhiteSpace(textoNuevo) OrElse
           String.Equals(textoNuevo.Trim(), If(detalle.Descripcion, String.Empty).Trim(), StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        ' Abrir búsqueda de productos con el texto ingresado como filtro
        Try
            ' The dialog is disposed when the Using block ends, whether the user picks a product
            ' or cancels.
            Using openDialog As New frmBuscarProducto()
                openDialog.FiltroInicial = textoNuevo.Trim()
                If openDialog.ShowDialog(Me) = DialogResult.OK AndAlso openDialog.ProductoSeleccionado IsNot Nothing Then
                    Dim producto = openDialog.ProductoSeleccionado
                    ' Auto-populate campos desde el producto seleccionado
                    detalle.IdProducto = CInt(producto.IdProducto)
                    detalle.CodigoProducto = producto.Codigo
                    detalle.Descripcion = producto.Descripcion
                    detalle.UnidadMedida = producto.UnidadMedida
                    ' The current price is kept when the product has no positive purchase price.
                    ' Otherwise the purchase price is converted to the order's currency.
                    If producto.PrecioCompra.HasValue AndAlso producto.PrecioCompra.Value > 0D Then
                        detalle.PrecioUnitario = PrecioEnMonedaDeLaOrden(producto.PrecioCompra.Value)
                    End If
                    ' A product with 0% IVA leaves the line's existing IVA% unchanged.
                    If producto.IVAPorcentaje > 0D Then
                        detalle.IVAPorcentaje = IVAQueCorresponde(producto.IVAPorcentaje)
                    End If
                    CalcularImportesDetalle(detalle)
                    ' A full rebuild is used because code, description and unit columns changed
                    ' too, not just the total.
                    RefrescarSourceGridDetalles()
                    CalcularTotales()
                Else
                    ' Usuario canceló, revertir el texto al original
                    _sgDetallesActualizando = True
                    sgDetalles(rowIndex, COL_DESCRIPCION).Value = detalle.Descripcion
                    sgDetalles.InvalidateRange(New Range(rowIndex, COL_DESCRIPCION, rowIndex, COL_DESCRIPCION))
                    _sgDetallesActualizando = False
                End If
            End Using
        Catch ex As Exception
            ' Releases the guard in case the exception hit while the description was being
            ' restored.
            _sgDetallesActualizando = False
            EventLogHelper.LogError("Error en búsqueda directa por descripción", ex, textoNuevo)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the line from the grid's list and from _ordenCompra.Detalles. Only lines with
    ''' IdDetalle greater than zero go into _detallesEliminados; unsaved lines (IdDetalle 0) just
    ''' disappear. If _ordenCompra or its Detalles is Nothing, nothing is recorded.
    ''' </summary>
    Private Sub EliminarFilaSourceGrid(rowIndex As Integer)
        Try
            Dim lista = ObtenerListaDetalles()
            Dim detalleIndex As Integer = rowIndex - 1

            If detalleIndex < 0 OrElse detalleIndex >= lista.Count Then Return

            Dim resultado As DialogResult = MessageBox.Show(
                "¿Desea eliminar este detalle?",
                "Confirmar",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question)

            If resultado = DialogResult.Yes Then
                Dim detalleEliminar As DetalleOrden = lista(detalleIndex)

                ' Remover de BindingSource (UI)
                lista.RemoveAt(detalleIndex)

                ' También remover de la orden y registrar eliminación
                If _ordenCompra IsNot Nothing AndAlso _ordenCompra.Detalles IsNot Nothing Then
                    If _ordenCompra.Detalles.Contains(detalleEliminar) Then
                        _ordenCompra.Detalles.Remove(detalleEliminar)
                    End If
                    ' An IdDetalle of zero or less marks a line that was never saved, so there is
                    ' nothing to delete later.
                    If detalleEliminar.IdDetalle > 0 Then
                        _detallesEliminados.Add(detalleEliminar)
                    End If
                End If

                ' The full rebuild is required here. Rows below the removed one still hold
                ' handlers bound to their old row index, which would now point one line too far.
                RefrescarSourceGridDetalles()
                CalcularTotales()
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al eliminar detalle desde SourceGrid", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Carga una orden de compra por ID
    ''' </summary>
    Private Sub CargarOrdenCompra(idOC As Integer)
        Try
            ' A Nothing result is handled below by showing a message and closing the form.
            _ordenCompra = _repositorio.ObtenerOrdenCompraPorId(idOC)

            If _ordenCompra IsNot Nothing Then
                ' GARANTIZAR que NUNCA haya Nothing en Detalles
                If _ordenCompra.Detalles Is Nothing Then
                    ' Later steps iterate and clone Detalles, so it must not be Nothing.
                    _ordenCompra.Detalles = New System.Collections.Generic.List(Of DetalleOrden)()
                End If

                ' Calcular importes para cada detalle (incluye CantXCaja si fue importada)
                For Each detalle In _ordenCompra.Detalles
                    ' Line totals are computed before cloning so the original snapshot holds the
                    ' same derived TotalLinea values as the working copy.
                    CalcularImportesDetalle(detalle)
                Next

                ' Guardar copia profunda de los datos originales para detectar cambios
                _datosOriginales = ClonarOrdenCompra(_ordenCompra)

                ' Guardar valores originales de campos editables para restaurar en cancel
                GuardarValoresOriginales()

                ' --- INICIALIZAR HISTORIAL DE SEGUIMIENTO ---
                ConfigurarListViewHistorial()
                Dim repo As New OrdenCompraRepository()
                Dim dtHistorial As DataTable = repo.ObtenerHistorialOC(idOC)
                CargarHistorial(dtHistorial)

                ' Mostrar datos en la interfaz
                MostrarDatosOrdenCompra()

                ' Deshabilitar edición inicialmente
                HabilitarEdicion(False)

                ' Ajustar visibilidad del botón "Aprobar" según el estado cargado
                ActualizarVisibilidadBotonAprobacion()

                ' Registrar consulta para el widget de actividad reciente
                RegistrarConsultaOC()

            Else
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "No se encontró la orden de compra especificada.", MessageBoxEffects.MessageType.ErrorType)
                ' The form closes itself when the order does not exist, and also after any load
                ' error below.
                Me.Close()
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar orden de compra", ex, $"id_oc={idOC}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al cargar orden de compra: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Clona el objeto para crear una copia de orígenes
    ''' </summary>
    Private Function ClonarOrdenCompra(orden As OrdenCompraH) As OrdenCompraH
        ' Builds new OrdenCompraH and DetalleOrden objects, so edits to the working lines do not
        ' alter this snapshot.
        Dim clon As New OrdenCompraH With {
            .IdOC = orden.IdOC,
            .NumeroOC = orden.NumeroOC,
            .TipoCompra = orden.TipoCompra,
            .FechaEmision = orden.FechaEmision,
            .FechaEntregaEstimada = orden.FechaEntregaEstimada,
            .PlazoEntregaDias = orden.PlazoEntregaDias,
            .IdProveedor = orden.IdProveedor,
            .IdIncoterm = orden.IdIncoterm,
            .IdCondicionPago = orden.IdCondicionPago,
            .Moneda = orden.Moneda,
            .TipoCambio = orden.TipoCambio,
            .Subtotal = orden.Subtotal,
            .IVA = orden.IVA,
            .Total = orden.Total,
            .Estado = orden.Estado,
            .Incoterm = orden.Incoterm,
            .Prioridad = orden.Prioridad,
            .Observaciones = orden.Observaciones,
            .UsuarioCreacion = orden.UsuarioCreacion,
            .UsuarioModificacion = orden.UsuarioModificacion
        }

        ' Clonar detalles
        If orden.Detalles IsNot Nothing Then
            ' When the source has no Detalles, the clone's Detalles keeps whatever OrdenCompraH
            ' assigns by default.
            clon.Detalles = New List(Of DetalleOrden)
            For Each detalle In orden.Detalles
                clon.Detalles.Add(New DetalleOrden With {
                    .IdDetalle = detalle.IdDetalle,
                    .IdOC = detalle.IdOC,
                    .IdProducto = detalle.IdProducto,
                    .CodigoProducto = detalle.CodigoProducto,
                    .Descripcion = detalle.Descripcion,
                    .Cantidad = detalle.Cantidad,
                    .UnidadMedida = detalle.UnidadMedida,
                    .PrecioUnitario = detalle.PrecioUnitario,
                    .IVAPorcentaje = detalle.IVAPorcentaje,
                    .TotalLinea = detalle.TotalLinea,
                    .PartidaPresupuestal = detalle.PartidaPresupuestal
                })
            Next
        End If

        Return clon
    End Function

    ''' <summary>
    ''' Asigna "valor" al DateTimePicker "control" solo si está dentro de los
    ''' rangos MinDate/MaxDate del control (evita ArgumentOutOfRangeException
    ''' cuando la BD contiene fechas fuera del rango permitido por el picker).
    ''' </summary>
    Private Sub AsignarFechaSegura(control As DateTimePicker, valor As DateTime)
        Try
            ' Out-of-range dates are skipped, leaving the picker's previous value in place.
            If valor >= control.MinDate AndAlso valor <= control.MaxDate Then
                control.Value = valor
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarOrdenCompra.AsignarFechaSegura", ex, $"control={control.Name} valor={valor}")
        End Try
    End Sub

    ''' <summary>
    ''' Muestra los datos de la orden de compra en la interfaz
    ''' </summary>
    Private Sub MostrarDatosOrdenCompra()
        If _ordenCompra Is Nothing Then Return

        ' Encabezado
        txtIdOC.Text = _ordenCompra.IdOC.ToString()
        txtNumeroOC.Text = _ordenCompra.NumeroOC

        ' Fechas (Protección de rango: DateTimePicker lanza excepcion si la fecha
        ' esta fuera de MinDate/MaxDate; se conserva el valor actual del control en vez de
        ' caerse el formulario completo)
        AsignarFechaSegura(dtpFechaEmision, _ordenCompra.FechaEmision)
        ' Without an estimated delivery date, dtpFechaEntrega keeps its current value.
        If _ordenCompra.FechaEntregaEstimada.HasValue Then
            AsignarFechaSegura(dtpFechaEntrega, _ordenCompra.FechaEntregaEstimada.Value)
        End If

        ' Proveedor
        _idProveedorSeleccionado = _ordenCompra.IdProveedor
        ' An IdProveedor of zero or less means no supplier. If the supplier lookup fails, the box
        ' shows the numeric ID and the label is left empty.
        If _ordenCompra.IdProveedor > 0 Then
            Dim proveedor = _repositorio.ObtenerProveedorPorId(_ordenCompra.IdProveedor)
            Dim nombreProveedor = If(proveedor IsNot Nothing, proveedor.Nombre, _ordenCompra.IdProveedor.ToString())
            EstablecerTextoSilencioso(txtIdProveedor, nombreProveedor, _ordenCompra.IdProveedor)
            lblProveedor.Text = If(proveedor IsNot Nothing, proveedor.Nombre, "")
        Else
            EstablecerTextoSilencioso(txtIdProveedor, "", Nothing)
            lblProveedor.Text = ""
        End If

        ' Campos ComboBox - ESTADO Y PRIORIDAD ----
        If Not String.IsNullOrEmpty(_ordenCompra.Estado) Then
            SetEstado(_ordenCompra.Estado)
        End If

        If Not String.IsNullOrEmpty(_ordenCompra.Prioridad) Then
            SetPrioridad(_ordenCompra.Prioridad)
        End If

        ' Tipo de compra, cargar incoterms, seleccionar y sincronizar moneda
        If Not String.IsNullOrEmpty(_ordenCompra.TipoCompra) Then
            SetTipoCompra(_ordenCompra.TipoCompra)
        End If
        ' The type is set before the combo is filled, and the combo is filled before SetIncoterm
        ' selects from it.
        CargarIncoterms()
        ' The same combo holds the incoterm for IMPORTADA orders and the payment condition for any
        ' other type. The type comparison ignores case.
        Dim idIncoterm As Integer? = If(LeerTipoCompra().ToUpperInvariant() = "IMPORTADA",
                                         _ordenCompra.IdIncoterm, _ordenCompra.IdCondicionPago)
        If idIncoterm.HasValue AndAlso idIncoterm.Value > 0 Then
            SetIncoterm(idIncoterm.Value)
        End If
        If Not String.IsNullOrEmpty(_ordenCompra.Moneda) Then SetMoneda(_ordenCompra.Moneda)

        ' Campos de texto - TOTALES ----
        txtSubtotal.Text = If(_ordenCompra.Subtotal.HasValue, _ordenCompra.Subtotal.Value.ToString("N2"), "0.00")
        txtIVA.Text = If(_ordenCompra.IVA.HasValue, _ordenCompra.IVA.Value.ToString("N2"), "0.00")
        txtTotal.Text = If(_ordenCompra.Total.HasValue, _ordenCompra.Total.Value.ToString("N2"), "0.00")
        txtTipoCambio.Text = If(_ordenCompra.TipoCambio.HasValue, _ordenCompra.TipoCambio.Value.ToString("N4"), "1.0000")

        ' Otros
        txtObservaciones.Text = _ordenCompra.Observaciones
        If _txtReferenciaPI IsNot Nothing Then _txtReferenciaPI.Text = _ordenCompra.ReferenciaPI

        ' Bloquear/mostrar campo Ref. PI según vigencia de fechas
        ActualizarVisibilidadReferenciaPI()

        ' DETALLES
        CargarDetalles()
        ActualizarTotalesStatus()

        ' --- CARGAR DOCUMENTOS Y GASTOS ----
        CargarDocumentosYGastos()

        ' --- CARGAR RECEPCIONES ----
        CargarRecepciones()

        ' Ajustar visibilidad de controles de Tracking según tipo de compra
        ActualizarVisibilidadTracking()

        ' Sincronizar visibilidad del botón "Cerrar" con la vigencia actual de las fechas
        ActualizarVisibilidadBotonValorizar()

        ' Resetear indicadores de cambios
        _hayCambiosForm = False
    End Sub

#Region "--- IMPORTACIONES ---"
    Private Sub InicializarImportacionesUI()
        If TabPage5 Is Nothing Then Return

        TabPage5.Text = "Importaciones"
        ' Removes any designer content so the tab holds only the sub-tabs built here.
        TabPage5.Controls.Clear()
        TabPage5.Padding = New System.Windows.Forms.Padding(8)

        ' Barra de botones para cada sub-pestaña
        Dim tsDocumentos As System.Windows.Forms.ToolStrip = CrearToolbarBase()
        Dim tsGastos As System.Windows.Forms.ToolStrip = CrearToolbarBase()

        ' The & marks each button's Alt-key letter; each button in this form uses a different
        ' letter.
        _btnAgregarDocumento = New ToolStripButton("➕ Agregar &documento") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        _btnEditarDocumento = New ToolStripButton("✏ &Editar documento") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        _btnEliminarDocumento = New ToolStripButton("🗑 E&liminar documento") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = System.Drawing.Color.Firebrick}
        ' The documents toolbar has its own refresh button, but it calls the same handler as
        ' _btnRefrescarImportaciones.
        Dim btnRefrescarDocs As New ToolStripButton("⟳ &Refrescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}

        _btnAgregarGasto = New ToolStripButton("➕ Agregar &gasto") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        _btnEditarGasto = New ToolStripButton("✏ Edi&tar gasto") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        _btnEliminarGasto = New ToolStripButton("🗑 Elimina&r gasto") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = System.Drawing.Color.Firebrick}
        _btnRefrescarImportaciones = New ToolStripButton("⟳ Re&frescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}

        ' Handlers directos para la toolbar
        AddHandler _btnAgregarDocumento.Click, AddressOf BtnAgregarDocumento_Click
        AddHandler _btnEditarDocumento.Click, AddressOf BtnEditarDocumento_Click
        AddHandler _btnEliminarDocumento.Click, AddressOf BtnEliminarDocumento_Click
        AddHandler btnRefrescarDocs.Click, Sub(s, e) BtnRefrescarImportaciones_Click()
        AddHandler _btnAgregarGasto.Click, AddressOf BtnAgregarGasto_Click
        AddHandler _btnEditarGasto.Click, AddressOf BtnEditarGasto_Click
        AddHandler _btnEliminarGasto.Click, AddressOf BtnEliminarGasto_Click
        AddHandler _btnRefrescarImportaciones.Click, Sub(s, e) BtnRefrescarImportaciones_Click()

        tsDocumentos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {_btnAgregarDocumento, _btnEditarDocumento, _btnEliminarDocumento, New ToolStripSeparator(), btnRefrescarDocs})
        tsGastos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {_btnAgregarGasto, _btnEditarGasto, _btnEliminarGasto, New ToolStripSeparator(), _btnRefrescarImportaciones})

        ' Sub tab control con Documentos y Gastos
        _subTabImportaciones = New System.Windows.Forms.TabControl() With {.Dock = DockStyle.Fill, .Padding = New System.Drawing.Point(12, 4)}
        Dim pageDocumentos As New System.Windows.Forms.TabPage() With {.Text = "Documentos", .Padding = New System.Windows.Forms.Padding(6)}
        Dim pageGastos As New System.Windows.Forms.TabPage() With {.Text = "Gastos", .Padding = New System.Windows.Forms.Padding(6)}

        ' Grids SourceGrid de documentos y gastos
        _gridDocumentos = New SourceGrid.Grid() With {.Dock = DockStyle.Fill}
        _gridGastos = New SourceGrid.Grid() With {.Dock = DockStyle.Fill}
        ConfigurarGridImportaciones(_gridDocumentos)
        ConfigurarGridImportaciones(_gridGastos)

        ' Doble clic en cualquier celda abre el modal correspondiente
        AddHandler _gridDocumentos.MouseDoubleClick, AddressOf GridDocumentos_MouseDoubleClick
        AddHandler _gridGastos.MouseDoubleClick, AddressOf GridGastos_MouseDoubleClick

        ' The Fill grid is added before its Top toolbar. WinForms docks the later-added control
        ' first, so the toolbar takes the top strip and the grid fills the rest below it.
        pageDocumentos.Controls.Add(_gridDocumentos)
        pageDocumentos.Controls.Add(tsDocumentos)
        pageGastos.Controls.Add(_gridGastos)
        pageGastos.Controls.Add(tsGastos)

        _subTabImportaciones.TabPages.Add(pageDocumentos)
        _subTabImportaciones.TabPages.Add(pageGastos)
        TabPage5.Controls.Add(_subTabImportaciones)
    End Sub

    Private Function CrearToolbarBase() As System.Windows.Forms.ToolStrip
        Dim toolbar As New System.Windows.Forms.ToolStrip()
        toolbar.Dock = DockStyle.Top
        toolbar.GripStyle = ToolStripGripStyle.Hidden
        toolbar.RenderMode = ToolStripRenderMode.System
        ' AutoSize is off so the fixed height of 36 is kept.
        toolbar.AutoSize = False
        toolbar.Height = 36
        toolbar.ImageScalingSize = New System.Drawing.Size(16, 16)
        Return toolbar
    End Function

#End Region
End Class
