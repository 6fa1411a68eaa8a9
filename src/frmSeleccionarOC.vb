''' <summary>
''' Lets the user pick a purchase order for receiving from a SourceGrid list of orders whose state
''' allows reception. On load it builds the grid headers, reads all such orders into _dtOrdenes,
''' shows them through a filtered DataView, and then replaces the designer panels with a ToolStrip.
''' Grid row r (from 1 up) always maps to _dvActual(r - 1), so the grid must be rebuilt whenever
''' _dvActual changes. SeleccionarOC validates the chosen order and loads it through
''' OrdenCompraRepository. When shown modally it stores the order in OCSeleccionada and closes with
''' OK; otherwise it opens the reception editor and reloads the list afterwards.
''' </summary>
Public Class frmSeleccionarOC
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Set only by SeleccionarOC, and only after every validation passes, so a caller that gets
    ''' DialogResult.OK can read a fully loaded order with at least one detail line.
    ''' </summary>
    Private _ocSeleccionada As OrdenCompraH
    Private _repositorio As New OrdenCompraRepository
    ''' <summary>
    ''' _headers and _columns are parallel by index: column i of the grid shows _columns(i) under
    ''' the caption _headers(i). Adding a column means adding to both arrays in the same position.
    ''' id_oc is queried but not listed, so it is never displayed yet is still read from the view.
    ''' </summary>
    Private ReadOnly _headers() As String = {"Numero OC", "Fecha Emision", "Proveedor", "Total", "Estado", "Tipo Compra"}
    Private ReadOnly _columns() As String = {"numero_oc", "fecha_emision", "proveedor", "total", "estado", "tipo_compra"}
    ''' <summary>
    ''' Full unfiltered query result. It stays Nothing until a load succeeds, and
    ''' FiltrarOrdenesCompra does nothing while it is Nothing.
    ''' </summary>
    Private _dtOrdenes As DataTable
    ''' <summary>
    ''' The view currently shown in the grid. ObtenerFilaSeleccionada indexes it by grid row, so it
    ''' is assigned in the same step that rebuilds the grid.
    ''' </summary>
    Private _dvActual As DataView
    Private _toolStrip As ToolStrip

    Public ReadOnly Property OCSeleccionada() As OrdenCompraH
        Get
            Return _ocSeleccionada
        End Get
    End Property

#Region "Eventos del formulario"

    ''' <summary>
    ''' Order matters: the grid must exist before the load fills it, and the toolbar is built last,
    ''' after the data is already shown.
    ''' </summary>
    Private Sub frmSeleccionarOC_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ConfigurarSourceGrid()
        CargarOrdenesCompra()
        EstandarizarBarra()
    End Sub

    ''' <summary>
    ''' Reemplaza la barra de controles (Panel1) por un ToolStrip estándar con
    ''' los botones de Seleccionar, Actualizar, Buscar y Cerrar.
    ''' </summary>
    Private Sub EstandarizarBarra()
        Try
            Dim txtBusquedaToolStrip As ToolStripTextBox

            _toolStrip = New ToolStrip() With {
                .Dock = DockStyle.Top,
                .GripStyle = ToolStripGripStyle.Hidden
            }

            ' Toolbar buttons reuse the existing Click handlers, passing the hidden designer
            ' buttons as senders, so keyboard, double-click and toolbar paths all end in the same
            ' methods.
            _toolStrip.Items.Add(BotonBarra("✔ &Seleccionar", Color.FromArgb(13, 110, 106), Sub() btnSeleccionar_Click(btnSeleccionar, EventArgs.Empty)))
            _toolStrip.Items.Add(New ToolStripSeparator())
            _toolStrip.Items.Add(BotonBarra("⟳ &Actualizar", Color.FromArgb(30, 64, 175), Sub() btnActualizar_Click(btnActualizar, EventArgs.Empty)))
            _toolStrip.Items.Add(New ToolStripSeparator())

            txtBusquedaToolStrip = New ToolStripTextBox() With {
                .Width = 220,
                .ToolTipText = "Buscar por número, proveedor o estado"
            }
            ' The toolbar box only mirrors its text into the hidden txtBuscar, whose TextChanged
            ' handler runs the filter, so filtering logic stays in one place.
            AddHandler txtBusquedaToolStrip.TextChanged, Sub(s, e) txtBuscar.Text = txtBusquedaToolStrip.Text
            _toolStrip.Items.Add(New ToolStripLabel("Buscar:"))
            _toolStrip.Items.Add(txtBusquedaToolStrip)
            _toolStrip.Items.Add(New ToolStripSeparator())
            _toolStrip.Items.Add(BotonBarra("🚪 &Cerrar", Color.FromArgb(120, 120, 120), Sub() btnCancelar_Click(btnCancelar, EventArgs.Empty)))

            ' BringToFront makes the docked-top strip take its place in the form's docking order.
            Me.Controls.Add(_toolStrip)
            _toolStrip.BringToFront()
            OCStandards.AplicarEstandarToolbar(_toolStrip)

            ' The old panels are hidden rather than removed, so txtBuscar and the buttons keep
            ' working as targets for the toolbar.
            pnlSuperior.Visible = False
            Panel1.Visible = False
        Catch ex As Exception
            EventLogHelper.LogError("frmSeleccionarOC.EstandarizarBarra", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a parameterless action as a text-only button with a coloured caption; the click's
    ''' sender and arguments are discarded.
    ''' </summary>
    Private Function BotonBarra(texto As String, color As Color, accion As Action) As ToolStripButton
        Dim boton As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = True,
            .ForeColor = color
        }
        AddHandler boton.Click, Sub(s, e) accion.Invoke()
        Return boton
    End Function

    Private Sub ConfigurarSourceGrid()
        sgOC.SelectionMode = SourceGrid.GridSelectionMode.Row
        SourceGridStyleHelper.AplicarEstiloListado(sgOC)
        ' Only the header row exists at this point; CargarGridDesdeVista redims again with the
        ' data rows.
        sgOC.Redim(1, _headers.Length)
        sgOC.FixedRows = 1

        Dim headerView As SourceGrid.Cells.Views.ColumnHeader = SourceGridStyleHelper.ObtenerHeaderView()

        For i As Integer = 0 To _headers.Length - 1
            Dim header As New SourceGrid.Cells.ColumnHeader(_headers(i))
            header.View = headerView
            sgOC(0, i) = header
        Next
    End Sub

    ''' <summary>
    ''' Loads every order whose state is in the reception list, newest first, then hands off to
    ''' FiltrarOrdenesCompra, which applies the current search text and fills the grid.
    ''' </summary>
    Private Sub CargarOrdenesCompra()
        Try
            Me.Cursor = Cursors.WaitCursor

            ' The IN list comes from OCEstadosHelper as ready SQL text, so the query takes no
            ' parameters and an empty parameter array is passed.
            Dim query As String = "SELECT oc.id_oc, oc.numero_oc, oc.fecha_emision, p.nombre AS proveedor, oc.total, oc.estado, oc.tipo_compra " &
                                  "FROM tbl_oc_ordenes_compra oc " &
                                  "INNER JOIN tbl_oc_proveedores p ON oc.id_proveedor = p.id_proveedor " &
                                  "WHERE oc.estado IN (" & OCEstadosHelper.EstadosRecepcionSql() & ") " &
                                  "ORDER BY oc.fecha_emision DESC"

            _dtOrdenes = DatabaseHelper.ExecuteQuery(query, New MySql.Data.MySqlClient.MySqlParameter() {})

            ' On an empty result the grid is reduced to its header row and _dvActual is cleared,
            ' so selection methods return Nothing.
            If _dtOrdenes Is Nothing OrElse _dtOrdenes.Rows.Count = 0 Then
                _dvActual = Nothing
                CargarGridDesdeVista(Nothing)
                lblContador.Text = "No se encontraron ordenes de compra"
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se encontraron ordenes de compra en estado " & String.Join(", ", OCEstadosHelper.EstadosQuePermitenRecepcion) & ".", MessageBoxEffects.MessageType.Hability)
                Return
            End If

            ' id_oc is required because selection reads it from the view; its absence is raised
            ' here and reported by the catch below like any load error.
            If Not _dtOrdenes.Columns.Contains("id_oc") Then
                Throw New Exception("La columna 'id_oc' no esta presente en los resultados.")
            End If

            ' Calling the filter instead of filling the grid directly keeps any search text
            ' already typed applied after a refresh.
            FiltrarOrdenesCompra()

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar ordenes de compra", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar ordenes de compra: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            lblContador.Text = "Error al cargar datos"
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from dv: one header row plus one row per view row. Nothing yields a
    ''' header-only grid. Header cells are recreated because Redim resizes the grid each time.
    ''' </summary>
    Private Sub CargarGridDesdeVista(ByVal dv As DataView)
        Dim cantidad As Integer = If(dv Is Nothing, 0, dv.Count)

        sgOC.Redim(cantidad + 1, _headers.Length)
        sgOC.FixedRows = 1

        Dim headerView As SourceGrid.Cells.Views.ColumnHeader = SourceGridStyleHelper.ObtenerHeaderView()
        For i As Integer = 0 To _headers.Length - 1
            Dim header As New SourceGrid.Cells.ColumnHeader(_headers(i))
            header.View = headerView
            sgOC(0, i) = header
        Next

        Dim viewLectura As SourceGrid.Cells.Views.Cell = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleLeft)
        Dim viewTotal As SourceGrid.Cells.Views.Cell = SourceGridStyleHelper.ObtenerVistaTotal()

        If dv IsNot Nothing Then
            For fila As Integer = 0 To dv.Count - 1
                Dim dr As DataRowView = dv(fila)

                For col As Integer = 0 To _columns.Length - 1
                    Dim nombreColumn As String = _columns(col)
                    Dim valor As Object = dr(nombreColumn)
                    ' Null and DBNull both show as empty text, and formatting below only applies
                    ' when the text parses.
                    Dim valorTexto As String = If(valor Is Nothing OrElse valor Is DBNull.Value, String.Empty, valor.ToString())

                    ' A date such as 2024-03-05 10:00 is shown as 05/03/2024; text that does not
                    ' parse as a date is shown unchanged.
                    If nombreColumn = "fecha_emision" Then
                        Dim fechaEmision As DateTime
                        If DateTime.TryParse(valorTexto, fechaEmision) Then
                            valorTexto = fechaEmision.ToString("dd/MM/yyyy")
                        End If
                    ElseIf nombreColumn = "total" Then
                        Dim total As Decimal
                        If Decimal.TryParse(valorTexto, total) Then
                            valorTexto = total.ToString("C2")
                        End If
                    End If

                    Dim celda As New SourceGrid.Cells.Cell(valorTexto)
                    If nombreColumn = "total" Then
                        celda.View = viewTotal
                    Else
                        celda.View = viewLectura
                    End If
                    sgOC(fila + 1, col) = celda
                Next
            Next
        End If

        AutoSizeColumnasOC()

        SourceGridStyleHelper.AplicarBanding(sgOC)

        ' Focusing row 1 makes the first order the active position, so Enter or the Select button
        ' works without clicking first.
        If cantidad > 0 Then
            Try
                sgOC.Selection.Focus(New SourceGrid.Position(1, 0), True)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sizes each column to its widest text among the header and up to the first 200 data rows,
    ''' plus 18 px padding, clamped to 70–350 px. A cell text measuring 100 px gives 118, and a 40
    ''' px header alone still gives 70.
    ''' </summary>
    Private Sub AutoSizeColumnasOC()
        Dim headerFont As New Font("Segoe UI", 9.75F)
        Dim padding As Integer = 18
        ' RowsCount includes the header, so a header-only grid gives 0 and the data loop is
        ' skipped.
        Dim sampleRows As Integer = Math.Min(sgOC.RowsCount - 1, 200)

        For col As Integer = 0 To sgOC.ColumnsCount - 1
            Dim maxWidth As Integer = 70

            Dim headerCell As SourceGrid.Cells.ICell = sgOC(0, col)
            If headerCell IsNot Nothing AndAlso headerCell.Value IsNot Nothing Then
                Dim sz = TextRenderer.MeasureText(headerCell.Value.ToString(), headerFont)
                maxWidth = Math.Max(maxWidth, sz.Width + padding)
            End If

            For row As Integer = 1 To sampleRows
                Dim dataCell As SourceGrid.Cells.ICell = sgOC(row, col)
                If dataCell IsNot Nothing AndAlso dataCell.Value IsNot Nothing Then
                    Dim sz = TextRenderer.MeasureText(dataCell.Value.ToString(), headerFont)
                    maxWidth = Math.Max(maxWidth, sz.Width + padding)
                End If
            Next

            sgOC.Columns(col).Width = Math.Min(maxWidth, 350)
        Next
        headerFont.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the view row under the grid's active row, or Nothing when there is no data, no
    ''' usable selection, or the row falls outside _dvActual.
    ''' </summary>
    Private Function ObtenerFilaSeleccionada() As DataRowView
        If _dvActual Is Nothing OrElse _dvActual.Count = 0 Then Return Nothing

        Try
            Dim posEnfocada As SourceGrid.Position = sgOC.Selection.ActivePosition
            Dim fila As Integer = posEnfocada.Row

            ' Row 0 is the header and negative values mean no active cell; in those cases the
            ' first selected data row is used instead.
            If fila <= 0 Then
                For f As Integer = 1 To sgOC.RowsCount - 1
                    If sgOC.Selection.IsSelectedRow(f) Then
                        fila = f
                        Exit For
                    End If
                Next
            End If

            ' Grid row 3 maps to _dvActual(2); a row past the view's count means the grid and the
            ' view are out of step.
            If fila <= 0 OrElse fila > _dvActual.Count Then Return Nothing

            Return _dvActual(fila - 1)
        Catch
            Return Nothing
        End Try
    End Function

    Private Sub btnSeleccionar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSeleccionar.Click
        SeleccionarOC()
    End Sub

    ''' <summary>
    ''' Checks run in order: a row is chosen, its id exists, its state allows reception, the
    ''' repository returns the order, the order has detail lines, and a partially received order has
    ''' no total reception yet. The first failure shows a message and leaves the form open.
    ''' </summary>
    Private Sub SeleccionarOC()
        EventLogHelper.LogInfo("SeleccionarOC: inicio", Nothing)

        Dim drv As DataRowView = ObtenerFilaSeleccionada()

        If drv Is Nothing Then
            EventLogHelper.LogInfo("SeleccionarOC: sin fila seleccionada, se queda abierto", Nothing)
            MessageBox.Show(Me, "Seleccione una orden de compra de la lista.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Try
            ' The displayed text is never used; id and state are read from the underlying view
            ' row.
            Dim valorId As Object = drv("id_oc")

            If valorId Is Nothing OrElse DBNull.Value.Equals(valorId) Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo obtener el ID de la orden seleccionada.", MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            Dim idOC As Integer = Convert.ToInt32(valorId)
            Dim estadoOC As String = ""
            Dim valorEstado As Object = drv("estado")
            If valorEstado IsNot Nothing AndAlso Not DBNull.Value.Equals(valorEstado) Then
                estadoOC = valorEstado.ToString()
            End If

            ' The state is re-checked even though the query already filtered by it, because the
            ' list can be stale. An empty state is reported as DESCONOCIDO.
            If Not OCEstadosHelper.PermiteRecepcion(estadoOC) Then
                MessageBox.Show(OCEstadosHelper.MensajeNoPermiteRecepcion(If(String.IsNullOrEmpty(estadoOC), "DESCONOCIDO", estadoOC)), "Validacion", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Dim repo As New OrdenCompraRepository
            Dim oc As OrdenCompraH = repo.ObtenerOrdenCompraPorId(idOC)

            If oc Is Nothing Then
                EventLogHelper.LogInfo("SeleccionarOC: repositorio devolvió Nothing", $"id_oc={idOC}")
                MessageBox.Show(Me, "No se pudo cargar la información de la orden seleccionada.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            If oc.Detalles Is Nothing OrElse oc.Detalles.Count = 0 Then
                EventLogHelper.LogInfo("SeleccionarOC: OC sin detalles", $"id_oc={idOC}")
                MessageBox.Show(Me, "La orden seleccionada no tiene productos detallados.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Only RECIBIDA_PARCIAL orders are checked for an existing total reception; other
            ' allowed states skip this query.
            If estadoOC = "RECIBIDA_PARCIAL" Then
                If VerificarRecepcionTotalExistente(idOC) Then
                    EventLogHelper.LogInfo("SeleccionarOC: ya tiene recepción total", $"id_oc={idOC}")
                    MessageBox.Show(Me, "Esta orden ya tiene una recepción total registrada y no puede recibirse nuevamente.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If

            _ocSeleccionada = oc
            EventLogHelper.LogInfo("SeleccionarOC: OC aceptada", $"id_oc={idOC} estado={estadoOC} detalles={oc.Detalles.Count} modal={Me.Modal}")

            ' In modal use, the caller gets the order through OCSeleccionada after the OK result.
            ' When docked or non-modal, the form drives the reception itself.
            If Me.Modal Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                AbrirEditorDeRecepcion(oc.IdOC)
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al seleccionar orden de compra", ex, Nothing)
            MessageBox.Show(Me, $"Error al seleccionar la orden: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Abre el formulario de recepción para la OC elegida y, al cerrarse,
    ''' refresca la lista para reflejar alguna recepción recién ingresada.
    ''' </summary>
    ''' <param name="idOC">Identificador de la orden de compra a recepcionar.</param>
    Private Sub AbrirEditorDeRecepcion(ByVal idOC As Integer)
        Try
            EventLogHelper.LogInfo("SeleccionarOC: abriendo editor de recepción", $"id_oc={idOC}")

            ' The editor is shown modally and disposed by Using. The list reload only runs after
            ' it closes.
            Using frm As New frmEditarRecepcion(idOC, True)
                frm.ShowDialog(Me)
            End Using

            ' Reloading drops or updates orders whose state changed during reception.
            CargarOrdenesCompra()
        Catch ex As Exception
            EventLogHelper.LogError("Error al abrir la recepción desde el selector", ex, $"id_oc={idOC}")
            MessageBox.Show(Me, $"No se pudo abrir la recepción: {ex.Message}", "Recepción", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Counts receptions of type TOTAL for the order that are not RECHAZADA; any count above zero
    ''' means true.
    ''' </summary>
    Private Function VerificarRecepcionTotalExistente(ByVal idOC As Integer) As Boolean
        Try
            Dim query As String = "SELECT COUNT(*) as total FROM tbl_oc_recepciones " &
                                  "WHERE id_oc = @id_oc AND tipo_recepcion = 'TOTAL' AND estado_recepcion != 'RECHAZADA'"

            Dim parametros() As MySql.Data.MySqlClient.MySqlParameter = {
                MySqlParameterHelper.CreateIntParameter("@id_oc", idOC)
            }

            Dim resultado As Object = DatabaseHelper.ExecuteScalar(query, parametros)

            If resultado IsNot Nothing AndAlso Not DBNull.Value.Equals(resultado) Then
                Return Convert.ToInt32(resultado) > 0
            End If

            Return False

        Catch ex As Exception
            ' Any query error yields False, so the order is not blocked by this check when the
            ' database call fails.
            EventLogHelper.LogError("Error al verificar recepcion total", ex, $"id_oc={idOC}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets Cancel so a modal caller sees no selection.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub sgOC_DoubleClick(sender As Object, e As EventArgs) Handles sgOC.DoubleClick
        ' Diferimos la seleccion al siguiente ciclo del loop de mensajes.
        Me.BeginInvoke(New MethodInvoker(AddressOf SeleccionarOC))
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        CargarOrdenesCompra()
    End Sub

#End Region

#Region "Busqueda y filtrado"

    ''' <summary>
    ''' Also fires when the toolbar search box copies its text here.
    ''' </summary>
    Private Sub txtBuscar_TextChanged(sender As Object, e As EventArgs) Handles txtBuscar.TextChanged
        FiltrarOrdenesCompra()
    End Sub

    ''' <summary>
    ''' Builds an OR filter over the text columns with a contains-match. Numeric input also matches
    ''' id_oc exactly and the total as text. For input 12, the filter is id_oc = 12 OR the total's
    ''' text contains 12 OR numero_oc, proveedor, estado or tipo_compra contains 12.
    ''' </summary>
    Private Sub FiltrarOrdenesCompra()
        If _dtOrdenes Is Nothing Then Return

        Dim textoBusqueda As String = txtBuscar.Text.Trim()
        Dim dv As New DataView(_dtOrdenes)

        If Not String.IsNullOrEmpty(textoBusqueda) Then
            Try
                ' Doubling single quotes keeps the text inside the RowFilter string literals, so
                ' O'Brien becomes O''Brien.
                Dim busquedaSegura As String = textoBusqueda.Replace("'", "''")
                Dim criteriosBusqueda As New Generic.List(Of String)

                If IsNumeric(textoBusqueda) Then
                    criteriosBusqueda.Add($"id_oc = {textoBusqueda}")
                    criteriosBusqueda.Add($"Convert(total, 'System.String') LIKE '%{busquedaSegura}%'")
                End If

                criteriosBusqueda.Add($"numero_oc LIKE '%{busquedaSegura}%'")
                criteriosBusqueda.Add($"proveedor LIKE '%{busquedaSegura}%'")
                criteriosBusqueda.Add($"estado LIKE '%{busquedaSegura}%'")
                criteriosBusqueda.Add($"tipo_compra LIKE '%{busquedaSegura}%'")

                ' Assigning RowFilter parses the expression, so a rejected expression surfaces
                ' here as an exception.
                dv.RowFilter = String.Join(" OR ", criteriosBusqueda)
            Catch ex As Exception
                EventLogHelper.LogError("Error en filtro de ordenes de compra", ex, textoBusqueda)
                ' On a filter error the unfiltered view is shown instead of an empty grid.
                dv = New DataView(_dtOrdenes)
            End Try
        End If

        ' The view and the grid are replaced together to keep the row mapping used by
        ' ObtenerFilaSeleccionada.
        _dvActual = dv
        CargarGridDesdeVista(dv)

        If String.IsNullOrEmpty(textoBusqueda) Then
            lblContador.Text = $"Mostrando {dv.Count} ordenes de compra"
        Else
            lblContador.Text = $"Mostrando {dv.Count} de {_dtOrdenes.Rows.Count} ordenes de compra"
        End If
    End Sub

    ''' <summary>
    ''' Enter in the search box is swallowed and moves focus to the grid only when it has data rows,
    ''' so a second Enter selects from the grid rather than from the box.
    ''' </summary>
    Private Sub txtBuscar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtBuscar.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
            If sgOC.RowsCount > 1 Then
                sgOC.Focus()
            End If
        End If
    End Sub

#End Region

#Region "Eventos de teclado"

    ''' <summary>
    ''' Enter selects only when the search box is not focused, so typing a search and pressing Enter
    ''' does not pick an order. Escape closes with Cancel.
    ''' </summary>
    Private Sub frmSeleccionarOC_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter AndAlso Not txtBuscar.Focused Then
            e.Handled = True
            SeleccionarOC()
        ElseIf e.KeyCode = Keys.Escape Then
            e.Handled = True
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

#End Region

#Region "Metodos publicos"

    ''' <summary>
    ''' Returns the id of the row under the grid selection without any state or detail checks. It
    ''' returns Nothing when no row is selected, the id is null, or reading fails.
    ''' </summary>
    Public Function ObtenerIdOCSeleccionado() As Integer?
        Try
            Dim drv As DataRowView = ObtenerFilaSeleccionada()

            If drv IsNot Nothing Then
                Dim valor As Object = drv("id_oc")
                If valor IsNot Nothing AndAlso Not DBNull.Value.Equals(valor) Then
                    Return Convert.ToInt32(valor)
                End If
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener ID de OC seleccionada", ex, Nothing)
        End Try
        Return Nothing
    End Function

#End Region

End Class
