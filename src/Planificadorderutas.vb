' Form that finds packing orders in a date range and lets the user export, remove, assign trucks
' to and reserve them, then issues dispatch guides and sales vouchers in bulk. A search fills
' LstDetalle from vw_pedidod_packing, and the number of rows found decides which buttons are
' enabled. Reserving moves packing rows from estado 1 to 2. Bulk issue then reads each order whose
' packing rows are at estado 2 and whose header is at estado 3 or below, and passes it to
' EmiteGuiasMasiva. That method writes the guide, advances the terminal counter, updates stock and
' states, and, if the signed XML is produced, emits and prints the voucher.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports System.Data
Imports System.Data.Odbc
Imports System.Net.Mail
Imports System.IO.Compression
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Text.Json


Public Class Planificadorderutas
    Private Sub Planificadorderutas_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        LstDetalle.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Builds a WHERE clause from the filters and fills LstDetalle. Buttons stay disabled while it
    ''' runs, and the Finally block restores them even when a date conversion or the query throws.
    ''' With no Catch, that exception still reaches the caller.
    ''' </summary>
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ActivaTools(False)
        Try
        ' Starts as a single space, so Trim gives length 0 until a filter is added; each IIf
        ' relies on that to decide whether an AND is needed.
        Dim filtroAdicional As String = " "
        Dim Cadena As String = ""
        ' Filtrar por serie
        If TxtIdSerie.Text.Length > 0 Then
            ' Comma-separated input becomes a quoted IN list: entering 1,5 gives serie
            ' in('1','5'). Escaping runs before the commas are replaced, so the quotes added by
            ' Replace are not escaped.
            filtroAdicional &= IIf(Len(filtroAdicional.Trim) > 0, " AND", "") & "  serie in('" & MySqlHelper.EscapeString(TxtIdSerie.Text).Replace(",", "','") & "')"
        End If

        ' Filtrar por documento
        If TxtIdDocumento.Text.Length > 0 Then
            filtroAdicional &= IIf(Len(filtroAdicional.Trim) > 0, " AND", "") & "  Pedido in('" & MySqlHelper.EscapeString(TxtIdDocumento.Text).Replace(",", "','") & "')"
        End If

        ' Filtrar por cliente
        If Me.TxtCliente.Text.Trim.Length > 0 Then
            ' Partial match anywhere in the client name.
            filtroAdicional &= IIf(Len(filtroAdicional.Trim) > 0, " AND", "") & "  Cliente like '%" & MySqlHelper.EscapeString(Me.TxtCliente.Text) & "%'"
        End If

        ' Consulta para obtener los pedidos por día
        Cadena = "SELECT * FROM vw_pedidod_packing where Entrega between '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" _
                     & IIf(Len(filtroAdicional.Trim) > 0, " AND ", "") & filtroAdicional & " Order by Serie, Pedido"

        ' Llamar a la función para rellenar el ListView
        ModListview.ListViewLS(LstDetalle, Cadena, False, "", 0, -1)
        Finally
        ' Runs after success or failure, so the form is not left locked.
        ActivaTools(True)

        ActivaToolsP(False)
        End Try

    End Sub
    ''' <summary>
    ''' Locks or unlocks the action buttons as a group while an operation runs. btnReservar is
    ''' handled only by ActivaToolsP.
    ''' </summary>
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btnGenerarLista.Enabled = Opcion
        btnAsignar.Enabled = Opcion         'Asigna Masivo
        btnCamionManual.Enabled = Opcion    'Asigna Manual
        BtnremoverdeLista.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Enables Excel export and reservation only when LstDetalle has items, so both stay off after
    ''' an empty search. Because it is called after ActivaTools, it sets the final state of
    ''' btnExcel.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
            btnReservar.Enabled = True
        Else
            btnExcel.Enabled = False
            btnReservar.Enabled = False
        End If
    End Sub
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Try
            ' Intenta exportar el ListView a un archivo Excel
            Dim exporter As New xmlClassExport()
            ' ExportListView returns the path of the file it wrote, which is then opened in the
            ' spreadsheet application. A failure in either step is shown in a message box instead
            ' of propagating.
            Dim rutaArchivoExcel As String = exporter.ExportListView(LstDetalle)

            ' Abre el archivo generado con la hoja de cálculo
            ExcelXmlExporter.OpenWithSpreadsheetApp(rutaArchivoExcel)

        Catch ex As Exception
            ' Maneja cualquier error y muestra un mensaje al usuario
            MessageBox.Show($"Error al exportar: {ex.Message}", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)


        Finally
            ' Reactiva las herramientas y controles necesarios
            ActivaTools(True)
            ActivaToolsP(True)
        End Try
    End Sub
    Private Sub btnGenerarLista_Click(sender As Object, e As EventArgs) Handles btnGenerarLista.Click
        PlanificadorGenerarLista.ShowDialog()
    End Sub
    Private Sub btnAsignar_Click(sender As Object, e As EventArgs) Handles btnAsignar.Click


        ' The stored procedure does the whole truck assignment for pending demand. LstDetalle is
        ' not reloaded here, so results appear only after another search.
        Dim queryAsignacionMasiva As String = "CALL sp_asignar_camiones_por_demanda()"
        BDTools.UpdateRegistrosC(queryAsignacionMasiva)

    End Sub

    Private Sub btnCamionManual_Click(sender As Object, e As EventArgs) Handles btnCamionManual.Click
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar un pedido.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The third column of the first selected row is parsed as a date and passed to LoadZonas
        ' before the dialog opens. CDate throws if that column does not hold a valid date.
        PlanificadorCamionesManual.LoadZonas(CDate(LstDetalle.SelectedItems.Item(0).SubItems(2).Text))
        PlanificadorCamionesManual.ShowDialog()

    End Sub

    Private Sub BtnremoverdeLista_Click(sender As Object, e As EventArgs) Handles BtnremoverdeLista.Click
        EliminarPedidoSeleccionado()
    End Sub
    ''' <summary>
    ''' Deletes only the first selected row, after confirmation. Its first two columns give the
    ''' terminal and sale ids that key tbl_pedidod_packing.
    ''' </summary>
    Private Sub EliminarPedidoSeleccionado()
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar un pedido para eliminar.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Confirmar eliminación
        Dim result As DialogResult = MessageBox.Show("¿Está seguro de que desea eliminar el pedido seleccionado?", "Confirmar eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = DialogResult.No Then Exit Sub

        ' Obtener los identificadores del pedido seleccionado
        Dim seleccionado As ListViewItem = LstDetalle.SelectedItems(0)
        Dim idTerminal As String = seleccionado.SubItems(0).Text
        Dim idVenta As String = seleccionado.SubItems(1).Text

        ' Ejecutar consulta SQL para eliminar el pedido
        Using connection As New MySqlConnection(BDTools.cnString)
            connection.Open()
            ' The ids are passed as parameters rather than joined into the SQL text.
            Dim query As String = "DELETE FROM tbl_pedidod_packing WHERE id_terminal = @id_terminal AND id_venta = @id_venta"
            Using command As New MySqlCommand(query, connection)
                command.Parameters.AddWithValue("@id_terminal", idTerminal)
                command.Parameters.AddWithValue("@id_venta", idVenta)
                Dim rowsAffected As Integer = command.ExecuteNonQuery()

                ' The row leaves the list only when the database reports a deleted row, which
                ' keeps the list in step with the table.
                If rowsAffected > 0 Then
                    MessageBox.Show("Pedido eliminado correctamente.")
                    LstDetalle.Items.Remove(seleccionado) ' Actualizar la lista
                Else
                    MessageBox.Show("No se pudo eliminar el pedido.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End Using
        End Using
    End Sub

    Private Sub btnReservar_Click(sender As Object, e As EventArgs) Handles btnReservar.Click
        Dim result As DialogResult = MessageBox.Show("¿Está seguro que desea continuar con la reserva de pedidos para despachar?", "Confirmación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If result = DialogResult.Yes Then
            CambiarTodosEstadosA2()
        Else
            MessageBox.Show("Operación cancelada por el usuario.", "Cancelado", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Moves every packing row in the table at estado 1 to estado 2, not only the rows shown in
    ''' LstDetalle. The count check runs first, so an update that would change nothing is reported
    ''' instead of run.
    ''' </summary>
    Private Sub CambiarTodosEstadosA2()
        Using connection As New MySqlConnection(BDTools.cnString)
            connection.Open()

            ' Validar si existen registros para preparar
            Dim validateQuery As String = "SELECT COUNT(*) FROM tbl_pedidod_packing WHERE estado = 1"
            Using validateCommand As New MySqlCommand(validateQuery, connection)
                Dim count As Integer = Convert.ToInt32(validateCommand.ExecuteScalar())
                If count = 0 Then
                    MessageBox.Show("No hay registros para preparar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Exit Sub inside the Using blocks still disposes the command and the
                    ' connection.
                    Exit Sub
                End If
            End Using

            ' Actualizar el estado de todos los registros
            Dim query As String = "UPDATE tbl_pedidod_packing SET estado = 2 WHERE estado = 1"

            Using command As New MySqlCommand(query, connection)
                Dim rowsAffected As Integer = command.ExecuteNonQuery()
                ' rowsAffected is the number of rows switched; for example, 12 pending rows give
                ' "Se prepararon 12 registros".
                MessageBox.Show($"Se prepararon {rowsAffected} registros para emitir documentos.", "Actualización completada", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Using
        End Using
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        Dim result As DialogResult = MessageBox.Show("¿Está seguro que desea continuar con la emisión másiva de comprobantes?", "Confirmación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If result = DialogResult.Yes Then
            ConsultarPedidosEstado2()
        Else
            MessageBox.Show("Operación cancelada por el usuario.", "Cancelado", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Finds orders ready for bulk issue: headers at estado 3 or below that have packing rows at
    ''' estado 2. Each one is issued in turn.
    ''' </summary>
    Private Sub ConsultarPedidosEstado2()
        ' Consulta para buscar registros con estado = 2
        Dim query As String =
        "
        SELECT a.id_terminal, a.id_venta, a.TipDoc, a.Estado
        FROM tbl_pedidoh a
        JOIN tbl_pedidod_packing b ON a.id_terminal = b.id_terminal AND a.id_venta = b.id_venta
        WHERE b.estado = 2 and a.estado <=3
        GROUP BY a.id_terminal, a.id_venta, a.TipDoc
    "

        Using connection As New MySqlConnection(BDTools.cnString)
            connection.Open()

            Using command As New MySqlCommand(query, connection)
                Using reader As MySqlDataReader = command.ExecuteReader()

                    ' Validar si se encontraron registros
                    If reader.HasRows Then
                        Dim idTerminal As String
                        Dim idVenta As String
                        Dim tipDoc As String
                        Dim estado As String

                        ' Recorrer los resultados del lector
                        While reader.Read()
                            ' Each row is issued while the reader is still open. The string ids
                            ' are converted implicitly to the Integer parameters of
                            ' EmiteGuiasMasiva.
                            idTerminal = reader("id_terminal").ToString()
                            idVenta = reader("id_venta").ToString()
                            tipDoc = reader("TipDoc").ToString()
                            estado = reader("Estado").ToString()

                            ' Llamar al método para emitir guía
                            EmiteGuiasMasiva(idTerminal, idVenta)
                        End While

                    Else
                        ' Si no se encontraron registros con estado = 2
                        MessageBox.Show("No se encontraron pedidos listos para emitir comprobantes.", "Consulta vacía", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Using
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Issues a dispatch guide (tipdoc 09) for one order and then its sales voucher. Order and
    ''' guide states move forward step by step as each stage succeeds.
    ''' </summary>
    Private Function EmiteGuiasMasiva(ByVal Serie As Integer, ByVal Pedido As Integer) As Boolean
        Dim ds As New DataSet ' Conjunto de Datos Temporal
        Dim Oper As Integer
        Dim PedidoGuia As String

        ' Builds the key that the guide header stores in comentarios: Serie 5 and Pedido 123 give
        ' 005-000123, which is matched as 'Pedido:005-000123'.
        PedidoGuia = String.Format("{0}-{1}", Serie.ToString().PadLeft(3, "0"c), Pedido.ToString().PadLeft(6, "0"c))

        ds = BDTools.CargaDS($"SELECT id_venta, Cliente FROM tbl_guiash WHERE comentarios='Pedido:{PedidoGuia}'")
        ' A guide already carrying that key means the order was issued before, so nothing is done.
        ' A repeated bulk run therefore skips orders that already have a guide.
        If ds.Tables(0).Rows.Count = 0 Then  'Existe la guia?
            Oper = If(Me.Label5.Tag = "Finalizado", 4, 3)
            Dim ds2 As New DataSet
            ds2 = BDTools.CargaDS($"SELECT tipdoc, Cliente, id_cliente, Compromisos FROM tbl_pedidoh WHERE id_terminal={Serie} AND id_venta={Pedido}")
            ' Proceeds only when exactly one order header matches; zero or several rows skip the
            ' order without a message.
            If ds2.Tables(0).Rows.Count() = 1 Then
                Dim idcliente As String = Convert.ToString(ds2.Tables(0).Rows(0)("id_cliente"))
                Dim Compromisos As String = Convert.ToString(ds2.Tables(0).Rows(0)("Compromisos"))
                Dim tipdoc As String = Convert.ToString(ds2.Tables(0).Rows(0)("tipdoc"))


                Dim nDocumento As Integer = 0  'Modifica secuencia para guía

                ' The next guide number is the terminal's tipdoc 09 counter plus one. With
                ' correlativo 1500, the guide becomes 1501.
                nDocumento = Conexion.BuscarDato($"SELECT correlativo+1 FROM tbl_terminales WHERE id={Serie} AND tipdoc='09' FOR UPDATE", 0)

                Dim fechacreamodifica As DateTime = Now()
                ' Copies the order header into a guide header with estado 2 and today's date. Its
                ' comentarios value is built with LPAD so that it matches the lookup key above.
                BDTools.UpdateRegistrosS($"
                INSERT INTO tbl_guiash
                SELECT {Serie}, {nDocumento}, CONCAT('{Format(Now(), "yyyy-MM-dd")}', ' ', CURRENT_TIME), id_cliente, Cliente, Subtotal, Impuestos, Total, CURRENT_USER, Id_almacen, id_moneda,
                       '{Format(fechacreamodifica, "yyyy-MM-dd")}' Fp, 2, DirEntrega, Tramo2,
                       CONCAT('Pedido:', LPAD(id_terminal,3,'0'),'-',LPAD(id_venta,6,'0')) Comentarios,
                       id_chofer, id_camion, Compromisos,
                       (SELECT id_tipmov FROM tbl_condpago WHERE id=id_condpago) tipmov,
                       0, id_condpago, oc
                FROM tbl_pedidoh h
                WHERE id_terminal={Serie} AND id_venta={Pedido};")


                ' Detail lines are copied under the same terminal and guide number and keep their
                ' sequence numbers.
                BDTools.UpdateRegistrosS($"
                INSERT INTO tbl_guiasd
                SELECT {Serie}, {nDocumento}, Secuencia, id_articulo, id_tax, Cantidad, Precio, SubTotal, Impuestos, Total, Venta, 2, Compromiso, Comentarios
                FROM tbl_pedidod
                WHERE id_terminal={Serie} AND id_venta={Pedido};")

                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Guía emitida correctamente.", MessageBoxEffects.MessageType.Success)

                ' The counter is saved only after both inserts, set to the number just used; in
                ' the example, the next guide reads 1502.
                BDTools.UpdateRegistrosS($"UPDATE tbl_terminales SET correlativo={nDocumento} WHERE id={Serie} AND tipdoc='09'")

                Conexion.CompStock(Serie, Pedido, "L", "PD")


                ' The order moves to estado 4 and the guide to 3 before the electronic document is
                ' built. If that step returns False, both keep these states and the order is not
                ' finalised.
                BDTools.UpdateRegistrosS($"UPDATE tbl_pedidoh SET estado=4, compromisos='Guíado' WHERE id_terminal={Serie} AND id_venta={Pedido}")
                BDTools.UpdateRegistrosS($"UPDATE tbl_guiash SET estado=3, compromisos='Despachado' WHERE id_terminal={Serie} AND id_venta={nDocumento}")

                Dim ruta As String = Invocador.Creararchivo(idcliente, "Documentos", "")
                ' The voucher is emitted only when the signed XML for the guide is produced.
                If Invocador.MakeFileXMLSignPrint("09", Serie, nDocumento, ruta, False) Then
                    ' Order document codes map to voucher codes: 19 or 91 become 01, and 39 or 93
                    ' become 03. Any other code passes through unchanged.
                    Select Case tipdoc
                        Case "19", "91"
                            tipdoc = "01"
                        Case "39", "93"
                            tipdoc = "03"
                    End Select

                    ' ComprobantePedido returns the voucher number. It is then used as id_venta in
                    ' the following update, the receivables procedure and printing.
                    Dim Venta As String = Conexion.ComprobantePedido(tipdoc, Serie, Pedido, 0)
                    BDTools.UpdateRegistrosS($"UPDATE tbl_ventah SET estado=3 WHERE id_terminal={Serie} AND id_venta={Venta} AND tipdoc='{tipdoc}'")


                    BDTools.UpdateRegistrosS($"UPDATE tbl_pedidoh SET estado=5, compromisos='Finalizado' WHERE id_terminal={Serie} AND id_venta={Pedido}")

                    BDTools.UpdateRegistrosS($"CALL sp_Cuentasxcobrar({Serie}, {Venta}, '{tipdoc}');")
                    ' Printing errors are logged and swallowed, so a printer problem does not
                    ' abort the rest of the bulk run.
                    Try
                        InvocaImpresiones.MandaImpresionComprobantes(tipdoc, Serie, Venta, Invocador.Creararchivo(idcliente, "Documentos", ""), True) ' Para mandar a imprimir
                    Catch ex As Exception
                        EventLogHelper.LogError("EmiteGuiasMasiva.Impresion", ex, $"{tipdoc} {Serie}-{Venta}")
                    End Try
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Comprobante emitido (lo envía el servicio SUNAT).", MessageBoxEffects.MessageType.Success)

                End If
            End If
            ds2.Dispose()
        End If
        ds.Dispose()
    End Function

End Class
