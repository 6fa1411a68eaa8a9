' Event handlers and helpers for the order form's tabs: documents, import expenses, receptions and
' tracking, plus extra toolbar buttons. Each add, edit or delete handler first checks that the
' order is saved (IdOC > 0) or that a row is selected. It then opens a modal dialog or
' confirmation, writes through _docGastoRepo or BDTools, and reloads the affected grid with
' CargarDocumentosYGastos, CargarRecepciones or CargarTracking so the screen matches the database.
' Failures are logged through EventLogHelper and reported in the main status label instead of
' being raised. The valorize button is created once by AsegurarBotonValorizar and shown by
' ActualizarVisibilidadBotonValorizar, which must be called again whenever the order's state
' changes.
Imports MySql.Data.MySqlClient
Imports SourceGrid
Partial Public Class frmEditarOrdenCompra

    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "Variables Privadas"
    ' Proveedor seleccionado en el cabezal — se usa para filtrar el buscador de
    ' facturas al vincular un documento/gasto con una compra.
#End Region

#Region "Gastos"
    ''' <summary>
    ''' Deletes the expense at the selected position after confirmation. The index from
    ''' ObtenerFilaSeleccionadaGasto is used directly on _dtGastos.Rows, so it must be a DataTable
    ''' row index and not a grid row that counts the header; a negative value means nothing is
    ''' selected.
    ''' </summary>
    Private Sub BtnEliminarGasto_Click(sender As Object, e As EventArgs)
        Try
            Dim filaIdx = ObtenerFilaSeleccionadaGasto()
            If filaIdx < 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un gasto en la grilla antes de eliminar.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            Dim idGasto = Convert.ToInt32(_dtGastos.Rows(filaIdx)("id_gasto"))
            ' The concept is read only to name the expense in the confirmation text.
            Dim concepto = _dtGastos.Rows(filaIdx)("concepto").ToString()

            Dim rpta = MessageBox.Show(
                $"¿Eliminar el gasto «{concepto}»?{Environment.NewLine}{Environment.NewLine}" &
                "Esta acción no se puede deshacer.",
                "Confirmar eliminación",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Warning)
            If rpta <> DialogResult.Yes Then Return

            ' The grid is reloaded only after a successful delete. If EliminarGasto throws, the
            ' catch reports the message and the grid keeps its current rows.
            _docGastoRepo.EliminarGasto(idGasto)
            CargarDocumentosYGastos()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Gasto eliminado.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("BtnEliminarGasto_Click", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo eliminar: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub


#End Region

#Region "Documentos"
    ''' <summary>
    ''' Rebuilds the grid as one header row plus one row per DataTable row. headers sets the column
    ''' count, and columns maps grid columns to DataTable column names by position, so columns must
    ''' not be longer than headers and each name must exist in dt. rightAlignColumns holds grid
    ''' column indexes, not names. A Nothing table leaves the grid untouched.
    ''' </summary>
    Private Sub CargarGridGenerico(grid As Grid, dt As DataTable, headers As String(), columns As String(), rightAlignColumns As Integer())
        If dt Is Nothing Then Return

        ' Primero REDIM para materializar filas/columnas. FixedRows debe setearse
        ' DESPUÉS, porque Grid.Redim reagrupa las filas en fixed/scrollable y
        ' sobreescribe FixedRows en algunos casos.
        grid.Redim(dt.Rows.Count + 1, headers.Length)
        grid.FixedRows = 1

        ' One header view instance is shared by every header cell, so a styling change here
        ' applies to all headers at once.
        Dim headerView As New SourceGrid.Cells.Views.ColumnHeader()
        headerView.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        headerView.BackColor = Color.FromArgb(240, 248, 255)
        headerView.Border = New DevAge.Drawing.RectangleBorder(
            New DevAge.Drawing.BorderLine(Color.FromArgb(200, 220, 240)),
            New DevAge.Drawing.BorderLine(Color.FromArgb(200, 220, 240)))

        For c As Integer = 0 To headers.Length - 1
            Dim colHeader As New SourceGrid.Cells.ColumnHeader(headers(c))
            colHeader.View = headerView
            grid(0, c) = colHeader
        Next

        For r As Integer = 0 To dt.Rows.Count - 1
            Dim row As DataRow = dt.Rows(r)
            For c As Integer = 0 To columns.Length - 1
                Dim val = row(columns(c))
                Dim text As String = If(val Is DBNull.Value, String.Empty, val.ToString())

                ' Any column whose name contains "fecha" or "Fecha" is shown as day/month/year
                ' when its text parses as a date under the current culture. Text that does not
                ' parse, such as the empty string from DBNull, is shown unchanged.
                If columns(c).Contains("fecha") OrElse columns(c).Contains("Fecha") Then
                    Dim dt2 As Date
                    If Date.TryParse(text, dt2) Then text = dt2.ToString("dd/MM/yyyy")
                End If

                ' Alinear numéricamente los montos: formatea a 2 decimales y
                ' alínea a la derecha para que los dígitos queden alineados
                ' verticalmente (decenas debajo de decenas, centenas debajo de
                ' centenas).
                If rightAlignColumns.Contains(c) Then
                    Dim dec As Decimal
                    ' For example, 1234.5 becomes 1,234.50 under an en-US culture. Non-numeric
                    ' text keeps its original form but is still right-aligned by the check below.
                    If Decimal.TryParse(text, dec) Then text = dec.ToString("N2")
                End If

                Dim contentAlign As DevAge.Drawing.ContentAlignment = DevAge.Drawing.ContentAlignment.MiddleLeft
                If rightAlignColumns.Contains(c) Then
                    contentAlign = DevAge.Drawing.ContentAlignment.MiddleRight
                End If

                Dim cell As New SourceGrid.Cells.Cell(text)
                ' Each cell gets its own view instance so that alignment can differ from column to
                ' column.
                Dim cellView As New SourceGrid.Cells.Views.Cell()
                cellView.Font = New Font("Segoe UI", 9)
                cellView.Border = New DevAge.Drawing.RectangleBorder(New DevAge.Drawing.BorderLine(Color.FromArgb(230, 230, 230)))
                cellView.TextAlignment = contentAlign
                cell.View = cellView
                grid(r + 1, c) = cell
            Next
        Next

        ' Widths are computed only after every cell exists, because the sizing reads the cell
        ' values.
        AutoSizeGridImportaciones(grid)

        ' When the handle already exists, the repaint is posted to the message queue. Before the
        ' handle exists, a one-shot HandleCreated handler repaints once and then detaches itself,
        ' so repeated loads do not accumulate handlers.
        If grid.IsHandleCreated Then
            grid.BeginInvoke(New Action(AddressOf grid.Invalidate))
        Else
            Dim handler As EventHandler = Nothing
            handler = Sub(o, args)
                          RemoveHandler grid.HandleCreated, handler
                          grid.Invalidate()
                      End Sub
            AddHandler grid.HandleCreated, handler
        End If
    End Sub

    ''' <summary>
    ''' Sets each column to the widest measured text among the header and at most the first 200 data
    ''' rows, plus 16 px of padding, clamped between 60 and 350. For example, a 90 px header and a
    ''' 400 px value give min(max(60, 106, 416), 350) = 350. Rows past 200 are not measured. A grid
    ''' with only the header row skips the inner loop and keeps the 60 px minimum or the header
    ''' width.
    ''' </summary>
    Private Sub AutoSizeGridImportaciones(grid As Grid)
        If grid Is Nothing OrElse grid.ColumnsCount = 0 Then Return
        ' This font must match the 9 pt Segoe UI used by the cell views in CargarGridGenerico, or
        ' the computed widths will not fit the drawn text.
        Dim font As New Font("Segoe UI", 9)
        Dim padding As Integer = 16
        Dim maxRowsToMesure As Integer = Math.Min(grid.RowsCount - 1, 200)
        For c As Integer = 0 To grid.ColumnsCount - 1
            Dim maxW As Integer = 60
            Dim headerCell = grid(0, c)
            If headerCell IsNot Nothing AndAlso headerCell.Value IsNot Nothing Then
                Dim sz = TextRenderer.MeasureText(headerCell.Value.ToString(), font)
                maxW = Math.Max(maxW, sz.Width + padding)
            End If
            For r As Integer = 1 To maxRowsToMesure
                Dim cell = grid(r, c)
                If cell IsNot Nothing AndAlso cell.Value IsNot Nothing Then
                    Dim sz = TextRenderer.MeasureText(cell.Value.ToString(), font)
                    maxW = Math.Max(maxW, sz.Width + padding)
                End If
            Next
            grid.Columns(c).Width = Math.Min(maxW, 350)
        Next
        font.Dispose()
        grid.Invalidate()
    End Sub

    ''' <summary>
    ''' Adds a document only once the order has a database id. The dialog receives the header's
    ''' supplier. The document is inserted first; if the dialog also linked a purchase, that
    ''' purchase header is then tagged with this order and origin 'OC' in a separate statement.
    ''' </summary>
    Private Sub BtnAgregarDocumento_Click(sender As Object, e As EventArgs)
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Guarde la orden antes de adjuntar documentos.", MessageBoxEffects.MessageType.Warning)
            Return
        End If

        Try
            Using frm As New frmAgregarDocumentoOC()
                frm.IdProveedorContexto = _idProveedorSeleccionado
                If frm.ShowDialog(Me) <> DialogResult.OK Then Return
                _docGastoRepo.InsertarDocumento(_ordenCompra.IdOC, frm.TipoDocumento, frm.NumeroDocumento, frm.FechaDocumento, frm.FechaRecepcion, frm.ArchivoRuta, frm.NombreArchivo, frm.TamanoArchivo, frm.Observaciones, frm.Estado, BDTools._usuarioLogueado)
                If frm.IdCompraVinculada > 0 Then
                    ' A failure while linking the purchase is only logged. The document is already
                    ' saved, and the grid is still reloaded afterwards.
                    Try
                        BDTools.UpdateRegistrosS("UPDATE tbl_compras_cabecera " &
                            $"   SET id_orden_compra = {_ordenCompra.IdOC}, origen = 'OC' " &
                            $" WHERE id = {frm.IdCompraVinculada}")
                    Catch exV As Exception
                        EventLogHelper.LogError("Vincular compra con OC", exV, $"id_compra={frm.IdCompraVinculada} oc={_ordenCompra.IdOC}")
                    End Try
                End If
                CargarDocumentosYGastos()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("BtnAgregarDocumento_Click", ex, $"oc={_ordenCompra?.IdOC}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo guardar el documento: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Editing needs a selected row. The negative index returned when nothing is selected stops
    ''' here, before any dialog opens.
    ''' </summary>
    Private Sub BtnEditarDocumento_Click(sender As Object, e As EventArgs)
        Dim filaIdx = ObtenerFilaSeleccionadaDocumento()
        If filaIdx < 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un documento en la grilla antes de editar.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        AbrirEditorDocumento(filaIdx)
    End Sub

    Private Sub AbrirEditorDocumento(rowIndex As Integer)
        Try
            ' rowIndex refers to _dtDocumentos, so it must come from
            ' ObtenerFilaSeleccionadaDocumento or an equivalent index into that table.
            Dim idDocumento = Convert.ToInt32(_dtDocumentos.Rows(rowIndex)("id_documento"))
            Using frm As New frmAgregarDocumentoOC()
                ' Antes de cargar datos del DB — la precarga del vínculo dispara
                ' la búsqueda que necesita saber a qué proveedor restringir.
                frm.IdProveedorContexto = _idProveedorSeleccionado
                frm.IdDocumentoEditar = idDocumento
                frm.CargarDatosParaEdicion()
                ' Cancelling the dialog returns without writing anything, and the grid is not
                ' reloaded.
                If frm.ShowDialog(Me) <> DialogResult.OK Then Return
                _docGastoRepo.ActualizarDocumento(idDocumento, frm.TipoDocumento, frm.NumeroDocumento, frm.FechaDocumento, frm.FechaRecepcion, frm.ArchivoRuta, frm.NombreArchivo, frm.TamanoArchivo, frm.Observaciones, frm.Estado)
                CargarDocumentosYGastos()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AbrirEditorDocumento", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo editar el documento: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub BtnEliminarDocumento_Click(sender As Object, e As EventArgs)
        Try
            Dim filaIdx = ObtenerFilaSeleccionadaDocumento()
            If filaIdx < 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un documento en la grilla antes de eliminar.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            ' The number and file name are read only to identify the document in the confirmation
            ' text.
            Dim idDocumento = Convert.ToInt32(_dtDocumentos.Rows(filaIdx)("id_documento"))
            Dim nombreArchivo = _dtDocumentos.Rows(filaIdx)("nombre_archivo").ToString()
            Dim numeroDoc = _dtDocumentos.Rows(filaIdx)("numero_documento").ToString()

            Dim rpta = MessageBox.Show(
                $"¿Eliminar el documento {numeroDoc} ({nombreArchivo})?{Environment.NewLine}{Environment.NewLine}" &
                "Esta acción borra también el adjunto en línea y no se puede deshacer.",
                "Confirmar eliminación",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Warning)
            If rpta <> DialogResult.Yes Then Return

            _docGastoRepo.EliminarDocumento(idDocumento)
            CargarDocumentosYGastos()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Documento eliminado.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("BtnEliminarDocumento_Click", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo eliminar: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub
#End Region

#Region "Gastos"
    ''' <summary>
    ''' Follows the same steps as adding a document: the save check, a modal dialog, an insert
    ''' through the repository (which also stores the linked purchase id with the expense), then an
    ''' optional best-effort tagging of the purchase header.
    ''' </summary>
    Private Sub BtnAgregarGasto_Click(sender As Object, e As EventArgs)
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Guarde la orden antes de registrar gastos.", MessageBoxEffects.MessageType.Warning)
            Return
        End If

        Try
        Using frm As New frmAgregarGastoImportacion()
            If frm.ShowDialog(Me) <> DialogResult.OK Then Return
            _docGastoRepo.InsertarGastoImportacion(_ordenCompra.IdOC, frm.Concepto, frm.TipoGasto, frm.Monto, frm.Moneda, frm.TipoCambio, frm.MontoLocal, frm.FechaGasto, frm.ProveedorGasto, frm.NumeroFacturaGasto, frm.EstadoGasto, frm.Observaciones, BDTools._usuarioLogueado, frm.IdCompraVinculada)
            If frm.IdCompraVinculada > 0 Then
                Try
                    BDTools.UpdateRegistrosS("UPDATE tbl_compras_cabecera " &
                        $"   SET id_orden_compra = {_ordenCompra.IdOC}, origen = 'OC' " &
                        $" WHERE id = {frm.IdCompraVinculada}")
                Catch exV As Exception
                    EventLogHelper.LogError("Vincular compra con OC (gasto)", exV, $"id_compra={frm.IdCompraVinculada} oc={_ordenCompra.IdOC}")
                End Try
            End If
        End Using
        ' The reload runs after the dialog has been disposed. A cancelled dialog returns from the
        ' Sub inside the Using block and never reaches this line.
        CargarDocumentosYGastos()
        Catch ex As Exception
            EventLogHelper.LogError("BtnAgregarGasto_Click", ex, $"oc={_ordenCompra?.IdOC}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo guardar el gasto: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub BtnRefrescarImportaciones_Click()
        CargarDocumentosYGastos()
    End Sub

    ''' <summary>
    ''' Returns at once if _btnValorizar already exists, so the separator and the three buttons are
    ''' added to the toolbar at most once per form. Only the valorize button starts hidden; "Ver
    ''' flujo" and PDF keep the default visibility. Errors are only logged.
    ''' </summary>
    Private Sub AsegurarBotonValorizar()
        If _btnValorizar IsNot Nothing Then Return
        Try
            _btnValorizar = New ToolStripButton("💰 &Valorizar") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .AutoSize = True,
                .ForeColor = Color.FromArgb(0, 102, 51),
                .Visible = False  ' se muestra condicional
            }
            AddHandler _btnValorizar.Click, AddressOf BtnValorizar_Click
            ToolStrip.Items.Add(New ToolStripSeparator())
            ToolStrip.Items.Add(_btnValorizar)

            ' Botón "Ver flujo" para todas las OCs
            Dim btnFlujo As New ToolStripButton("🔗 Ver &flujo") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .AutoSize = True
            }
            AddHandler btnFlujo.Click, AddressOf BtnVerFlujoOC_Click
            ToolStrip.Items.Add(btnFlujo)

            ' Botón PDF de OC — generación on-the-fly + visor embebido.
            Dim btnPdf As New ToolStripButton("📄 &PDF") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .AutoSize = True,
                .ForeColor = Color.FromArgb(33, 73, 117),
                .ToolTipText = "Generar PDF de la orden de compra para enviar al proveedor"
            }
            AddHandler btnPdf.Click, AddressOf BtnImprimirPdfOC_Click
            ToolStrip.Items.Add(btnPdf)
        Catch ex As Exception
            EventLogHelper.LogError("AsegurarBotonValorizar", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the flow view as a non-modal document tab in the main dock panel, using type "OC" and
    ''' this order's id.
    ''' </summary>
    Private Sub BtnVerFlujoOC_Click(sender As Object, e As EventArgs)
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Guarde la orden antes de ver el flujo.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        Dim frm As New frmFlujoDocumento("OC", 0, _ordenCompra.IdOC)
        frm.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    ''' <summary>
    ''' Genera el PDF de la OC on-the-fly en una carpeta temporal y lo abre en
    ''' el visor embebido (FormReportPDFViewer). Usa PdfOrdenCompraDoc.PdfOrdenCompra
    ''' que devuelve la ruta del .pdf generado.
    ''' </summary>
    Private Sub BtnImprimirPdfOC_Click(sender As Object, e As EventArgs)
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Guarde la orden antes de generar el PDF.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        Try
            ' Every generated PDF goes into one "OCompra" subfolder of the user's temp path, and
            ' the folder is created only when it is missing.
            Dim tempFolder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "OCompra")
            If Not System.IO.Directory.Exists(tempFolder) Then System.IO.Directory.CreateDirectory(tempFolder)
            Dim rutaPdf As String = PdfOrdenCompraDoc.PdfOrdenCompra(_ordenCompra.IdOC, tempFolder, False)
            ' An empty path or a missing file ends the action silently, with no message to the
            ' user.
            If String.IsNullOrEmpty(rutaPdf) OrElse Not System.IO.File.Exists(rutaPdf) Then Return
            Dim visor As New FormReportPDFViewer()
            visor.Tag = rutaPdf
            visor.Text = "Orden de Compra " & _ordenCompra.NumeroOC
            visor.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            visor.LoadPdfInWebBrowser(rutaPdf)
        Catch ex As Exception
            ' Unlike the other handlers, errors here are shown in a modal message box rather than
            ' the status label.
            EventLogHelper.LogError("BtnImprimirPdfOC_Click", ex, $"id_oc={_ordenCompra.IdOC}")
            MessageBox.Show("No se pudo generar el PDF: " & ex.Message, "OC PDF",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing until AsegurarBotonValorizar has created the button. The comparison ignores
    ''' case, and a Nothing state or type counts as empty. For example, "aprobada" with "Importada"
    ''' shows the button, while "APROBADA" with "NACIONAL" hides it.
    ''' </summary>
    Public Sub ActualizarVisibilidadBotonValorizar()
        If _btnValorizar Is Nothing OrElse _ordenCompra Is Nothing Then Return
        ' El botón "Valorizar" sólo aparece cuando la OC está APROBADA y es
        ' IMPORTADA. Después de valorizar la cabecera ya tiene estado='VALORIZADA'
        ' y el botón desaparece solo.
        Dim estado = If(_ordenCompra.Estado, "").ToUpperInvariant()
        Dim tipo = If(_ordenCompra.TipoCompra, "").ToUpperInvariant()
        _btnValorizar.Visible = (estado = "APROBADA" AndAlso tipo = "IMPORTADA")
    End Sub

    Private Sub BtnValorizar_Click(sender As Object, e As EventArgs)
        Try
            If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then Return
            ' Sums the paid expenses for the order, using monto_mxn and falling back to monto row
            ' by row. Expenses with a null status count as PENDIENTE and are excluded. For
            ' example, two paid rows, one with monto_mxn 1000 and one with a null monto_mxn and
            ' monto 250, give 1250.
            Dim totalPagados As Decimal = Convert.ToDecimal(DatabaseHelper.ExecuteScalar(
                "SELECT IFNULL(SUM(IFNULL(monto_mxn,monto)),0) FROM tbl_oc_gastos_importacion WHERE id_oc=@id AND COALESCE(estado_gasto,'PENDIENTE')='PAGADO'",
                New MySqlParameter("@id", _ordenCompra.IdOC)))
            ' Only the wording of the confirmation depends on whether the total is above zero;
            ' both paths let the user go ahead.
            Dim msg As String = If(totalPagados > 0,
                $"Esta OC tiene {totalPagados:N2} en gastos PAGADOS. ¿Confirmar valorización?",
                "Esta OC no tiene gastos PAGADOS — el landed cost será 0 (costo = precio OC). ¿Confirmar valorización igualmente?")
            If MessageBox.Show(Me, msg, "Valorizar OC",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            ' The update changes the database row only while it is still in APROBADA.
            BDTools.UpdateRegistrosS("UPDATE tbl_oc_ordenes_compra SET estado='VALORIZADA' WHERE id_oc=" &
                _ordenCompra.IdOC & " AND estado='APROBADA'")
            ' The local object, the header via SetEstado, and the button visibility are updated in
            ' that order. The button therefore hides at once, without reloading the order.
            _ordenCompra.Estado = "VALORIZADA"
            SetEstado("VALORIZADA")
            ActualizarVisibilidadBotonValorizar()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "OC valorizada — ya puede generar recepciones.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("BtnValorizar_Click", ex, $"oc={_ordenCompra?.IdOC}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo valorizar: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub BtnNuevaRecepcion_Click(sender As Object, e As EventArgs)
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Guarde la orden antes de crear una recepción.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        ' Reusamos el estado ya almacenado para evitar una consulta extra a la BD.
        Dim estado = If(_ordenCompra.Estado, "").ToUpperInvariant()
        ' Receptions are allowed only in the states accepted by OCEstadosHelper.PermiteRecepcion.
        ' The state is taken from the last load of the order, or from a valorization done in this
        ' form.
        If Not OCEstadosHelper.PermiteRecepcion(estado) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, OCEstadosHelper.MensajeNoPermiteRecepcion(estado), MessageBoxEffects.MessageType.Warning)
            Return
        End If
        Using frm As New frmEditarRecepcion(_ordenCompra.IdOC, True)
            frm.ShowDialog()
        End Using
        ' Receptions are reloaded after the dialog closes, whether or not anything was saved.
        CargarRecepciones()
    End Sub

    Private Sub GridRecepciones_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        ' Doble-click sobre la fila abre el detalle tipo spreadsheet.
        Try
            If e.Button <> MouseButtons.Left Then Return
            Dim pos As SourceGrid.Position = _gridRecepciones.PositionAtPoint(e.Location)
            ' Only left double-clicks on data rows act. Row 0 is the header, and an empty position
            ' means the click fell outside every cell.
            If pos.IsEmpty() OrElse pos.Row <= 0 Then Return  ' header
            ' Ignorar clicks sobre la columna QR — tiene su propio handler de Click.
            ' El doble-click sobre esa celda disparaba el detalle al segundo click.
            If pos.Column = 4 Then Return
            BtnVerRecepcion_Click(sender, e)
        Catch ex As Exception
            EventLogHelper.LogError("GridRecepciones_MouseDoubleClick", ex, Nothing)
        End Try
    End Sub

    Private Sub BtnVerRecepcion_Click(sender As Object, e As EventArgs)
        ' The reception id is read from column 0 of the selected grid row, so that column must
        ' keep holding the id. Grid row indexes count the header, which is why anything below 1 is
        ' rejected.
        If _gridRecepciones Is Nothing OrElse _gridRecepciones.RowsCount <= 1 Then Return
        Dim filaIdx As Integer = FilaSeleccionadaDe(_gridRecepciones)
        If filaIdx < 1 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione una recepción.", MessageBoxEffects.MessageType.Hability)
            Return
        End If
        Dim cellId = _gridRecepciones(filaIdx, 0).Value
        If cellId Is Nothing Then Return
        Dim idRec As Integer = Convert.ToInt32(cellId)
        ' Detalle tipo spreadsheet embebido en frmEditarRecepcion.
        Using editor As New frmEditarRecepcion(idRec)
            editor.ShowDialog()
        End Using
        ' The list is reloaded after the editor closes, so changes made inside it appear in the
        ' grid.
        CargarRecepciones()
    End Sub

    ' ===== Helpers comunes para grillas embebidas (Ingresos / Tracking) =====

    Private Function FilaSeleccionadaDe(grid As Grid) As Integer
        ' Returns the first row of the selection region. It falls back to the active cell's row
        ' when the region is empty or reading it throws, and returns -1 when nothing usable is
        ' selected. The result is a grid row index, so callers must treat 0 as the header.
        If grid Is Nothing OrElse grid.Selection Is Nothing Then Return -1
        Try
            Dim r As SourceGrid.RangeRegion = grid.Selection.GetSelectionRegion()
            Dim rowsIdx As Integer() = r.GetRowsIndex()
            If rowsIdx IsNot Nothing AndAlso rowsIdx.Length > 0 Then Return rowsIdx(0)
        Catch
        End Try
        If grid.Selection.ActivePosition.Row > 0 Then Return grid.Selection.ActivePosition.Row
        Return -1
    End Function

    Private Sub BtnRefrescarRecepciones_Click(sender As Object, e As EventArgs)
        CargarRecepciones()
    End Sub

    Private Sub BtnNuevoTracking_Click(sender As Object, e As EventArgs)
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Guarde la orden antes de registrar eventos de tracking.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        ' The editor receives 0 here, while BtnEditarTracking_Click passes the id of an existing
        ' row. The list is reloaded after the dialog closes.
        Using frm As New frmEditarTrackingImportacion(0)
            frm.ShowDialog()
        End Using
        CargarTracking()
    End Sub

    ''' <summary>
    ''' Works like BtnVerRecepcion_Click: it takes the id from column 0 of the selected tracking
    ''' row, opens the modal editor, then reloads the tracking grid.
    ''' </summary>
    Private Sub BtnEditarTracking_Click(sender As Object, e As EventArgs)
        If _gridTracking Is Nothing OrElse _gridTracking.RowsCount <= 1 Then Return
        Dim filaIdx As Integer = FilaSeleccionadaDe(_gridTracking)
        If filaIdx < 1 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un evento de tracking.", MessageBoxEffects.MessageType.Hability)
            Return
        End If
        Dim cellId = _gridTracking(filaIdx, 0).Value
        If cellId Is Nothing Then Return
        Dim idTracking As Integer = Convert.ToInt32(cellId)
        Using frm As New frmEditarTrackingImportacion(idTracking)
            frm.ShowDialog()
        End Using
        CargarTracking()
    End Sub

    Private Sub BtnRefrescarTracking_Click(sender As Object, e As EventArgs)
        CargarTracking()
    End Sub

#End Region

End Class
