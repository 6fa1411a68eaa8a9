' Lists petty-cash records from tbl_cajachicah in LstDetalle and enables actions according to the
' status of the selected row. Pedidos builds the query from the mode and the filters, refills the
' list, colours each row by status and warns about overdue records. Selecting a row runs
' DesactivaMenuEmergente and then ValidaEstado, which reads the status from sub-item 9. Edit,
' Excel, PDF and annul all take the record id from the selected row's first column. Annulment runs
' in a transaction and then reloads the list through Pedidos.
Imports MySql.Data.MySqlClient
Public Class registrodecajachica

    ''' <summary>
    ''' Pedidos calls this with False before loading and with True after, so these controls cannot
    ''' be used while the list is being refilled.
    ''' </summary>
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        mnuanular.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub

    ''' <summary>
    ''' Opcion sets only the annul menu. Excel depends only on whether the list has rows, so calling
    ''' this right after ActivaTools(True) turns Excel off again when a search returns nothing.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        mnuanular.Enabled = Opcion
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub

    Private Sub MouseEvento()
        DesactivaMenuEmergente()
        PediFact()
    End Sub

    Private Sub PediFact()
        Dim xEst As String = "15"
        Dim xiva As String = "Sin Reserva"
        Dim xNomEstado As String = ""

        ' Sub-item 9 holds the numeric status. The text is converted to Integer when it is passed
        ' to ValidaEstado.
        xEst = LstDetalle.SelectedItems(0).SubItems(9).Text
        ValidaEstado(xEst)

    End Sub

    ''' <summary>
    ''' Called after DesactivaMenuEmergente, so it only has to turn controls back on for statuses
    ''' that allow them. Excel ends enabled in every case.
    ''' </summary>
    Private Sub ValidaEstado(xest As Integer)

        If xest = CajaChicaEstados.EST_ANULADA Then
            DesactivaMenuEmergente()
            btnanular.Enabled = False
            mnuanular.Enabled = False
            btnPdfExportar.Enabled = False
            mnuVerPDF.Enabled = False
            btnPrint.Enabled = False

        ElseIf xest = 0 Or xest = 1 Or xest = 2 Then
            btnanular.Enabled = True
            mnuanular.Enabled = True
            btnPdfExportar.Enabled = True
            mnuVerPDF.Enabled = True
            btnPrint.Enabled = True
        End If
        btnExcel.Enabled = True
    End Sub

    ''' <summary>
    ''' Every context-menu item is turned off first. Excel and print then follow the selection, so
    ''' print ends up enabled whenever a row is selected.
    ''' </summary>
    Private Sub DesactivaMenuEmergente()
        For Each mnu In mnuCaja.MenuItems
            mnu.enabled = False
        Next

        btnPdfExportar.Enabled = False
        btnPrint.Enabled = False

        If LstDetalle.SelectedItems.Count = 0 Then
            btnExcel.Enabled = False
            btnPrint.Enabled = False
        Else
            btnExcel.Enabled = True
            btnPrint.Enabled = True
        End If

    End Sub

    Public Sub EditarPedido()
        ' The first column holds the record id that is passed to Cargar.
        CajaChica.Cargar(LstDetalle.SelectedItems(0).Text)
        CajaChica.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    Private Sub Pedidos()
        ActivaTools(False)

        ' Filtro starts as a single space, so Len(Filtro.Trim) is zero until a condition is added.
        ' This keeps the first condition from getting a leading AND.
        Dim Filtro As String = " "
        Dim SQL As String = ""

        If TxtIdSerie.Text.Length > 0 Then
            ' The text is escaped before commas are replaced, so the quotes added afterwards
            ' survive. For example, "12,13" becomes semana in('12','13').
            Filtro = Filtro & IIf(Len(Filtro.Trim) > 0, " AND", "") & "  semana in('" & Global.MySql.Data.MySqlClient.MySqlHelper.EscapeString(TxtIdSerie.Text).Replace(",", "','") & "')"
        End If

        If TxtCliente.Text.Trim.Length > 0 Then
            Filtro = Filtro & IIf(Len(Filtro.Trim) > 0, " AND", "") & "  gestor like '%" & Global.MySql.Data.MySqlClient.MySqlHelper.EscapeString(TxtCliente.Text) & "%'"
        End If

        ' Mode 0 ignores the dates and filters and shows only rows with status 0 or 1.
        If dtModo.SelectedIndex = 0 Then
            SQL = "SELECT * FROM tbl_cajachicah where estado in(0,1) Order by id"
        Else
            ' CDate parses the date boxes and Format gives MySQL date literals; for example, a
            ' Desde date of 5 March 2024 becomes '2024-03-05'.
            SQL = "select * from tbl_cajachicah where fecha between '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" & IIf(Len(Filtro.Trim) > 0, " AND ", "") & Filtro & " Order by id"
        End If

        ModListview.ListViewLS(LstDetalle, SQL, False, "", 0, -1)

        ' Both steps run after every load, so the overdue warning can appear on each search, not
        ' only when the form opens.
        ColorizarListaPorEstado()
        AlertarCajasVencidas()
        ActivaTools(True)
        ' This runs after ActivaTools(True), so the annul menu stays off until a row is selected
        ' and Excel reflects whether any rows came back.
        ActivaToolsP(False)
    End Sub

    ''' <summary>
    ''' Asigna BackColor/ForeColor a cada item según el estado para que el
    ''' usuario distinga visualmente Borrador, Revisado, Cerrada y Anulada.
    ''' </summary>
    Private Sub ColorizarListaPorEstado()
        ' Rows whose status text is not numeric, or is a number not listed below, keep the colours
        ' they were loaded with.
        For Each item As ListViewItem In LstDetalle.Items
            Dim est As String = item.SubItems(9).Text
            Dim estInt As Integer
            If Integer.TryParse(est, estInt) Then
                Select Case estInt
                    Case 0  ' Borrador
                        item.BackColor = Color.White
                        item.ForeColor = Color.Black
                    Case 1  ' Revisado
                        item.BackColor = Color.FromArgb(255, 243, 205)
                        item.ForeColor = Color.FromArgb(133, 100, 4)
                    Case 2  ' Cerrada
                        item.BackColor = Color.FromArgb(209, 231, 221)
                        item.ForeColor = Color.FromArgb(10, 88, 50)
                    Case 3  ' Reembolsada
                        item.BackColor = Color.FromArgb(230, 230, 230)
                        item.ForeColor = Color.FromArgb(80, 80, 80)
                    Case CajaChicaEstados.EST_ANULADA ' Anulada
                        item.BackColor = Color.FromArgb(248, 215, 218)
                        item.ForeColor = Color.FromArgb(114, 28, 36)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Alerta al usuario si hay cajas vencidas al ingresar al módulo.
    ''' </summary>
    Private Sub AlertarCajasVencidas()
        Try
            ' Only records still at status 0 or 1 with a fecha_limite earlier than today are
            ' counted. A NULL limit is never counted as overdue.
            Dim dvencidas As DataSet = BDTools.CargaDS("SELECT COUNT(*) FROM tbl_cajachicah WHERE fecha_limite IS NOT NULL AND fecha_limite < CURDATE() AND estado IN (0,1)")
            If dvencidas IsNot Nothing AndAlso dvencidas.Tables.Count > 0 AndAlso dvencidas.Tables(0).Rows.Count > 0 Then
                ' Convert.ToInt32 handles whatever numeric type COUNT(*) comes back as.
                Dim cantidad As Integer = Convert.ToInt32(dvencidas.Tables(0).Rows(0)(0))
                If cantidad > 0 Then
                    MessageBox.Show($"⚠ Hay {cantidad} caja(s) chica(s) con fecha límite vencida y sin cerrar.",
                                    "Cajas vencidas", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Catch
            ' Silenciar errores de la query de alerta
        End Try
    End Sub

    ''' <summary>
    ''' Opcion is ignored; the only effect is to empty the list.
    ''' </summary>
    Private Sub DeshabilitaBotones(ByVal Opcion As Boolean)
        LstDetalle.Items.Clear()
    End Sub

    Public Sub NuevoPedido()
        ' Any open CajaChica is closed first, and Tag is set to "Nuevo" before Show.
        If Conexion.EstaAbierto(CajaChica) = True Then CajaChica.Close()
        CajaChica.Tag = "Nuevo"
        CajaChica.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    Private Sub LstDetalle_MouseUp(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseUp
        ' The selection check keeps PediFact from reading SelectedItems(0) on an empty selection.
        If LstDetalle.SelectedItems.Count > 0 Then MouseEvento()
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        NuevoPedido()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Pedidos()
        ' Reloading clears the selection, so the context actions are turned off to match.
        DesactivaMenuEmergente()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ' Exportación Excel A4 de la caja chica seleccionada.
        ActivaTools(False)
        Try
            If LstDetalle.SelectedItems Is Nothing OrElse LstDetalle.SelectedItems.Count = 0 Then
                MessageBox.Show("Seleccione una caja chica para exportar.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim id As Integer
            ' The first column must parse as a positive integer before it is used as the export
            ' id.
            If Not Integer.TryParse(LstDetalle.SelectedItems(0).Text, id) OrElse id <= 0 Then
                MessageBox.Show("La caja seleccionada no tiene un ID válido.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' The generator returns a file path, which is then handed to the spreadsheet
            ' application.
            Dim rutaTmp As String = ExcelCajaChicaA4.ExcelCajaChicaA4Gen(id)
            ExcelXmlExporter.OpenWithSpreadsheetApp(rutaTmp)
        Catch ex As Exception
            EventLogHelper.LogError("registrodecajachica: error al exportar Excel", ex, Nothing)
            MessageBox.Show("Error al exportar a Excel: " & ex.Message,
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on the early Returns as well as on errors. ActivaToolsP comes last, so Excel
            ' ends up following the row count.
            ActivaTools(True)
            ActivaToolsP(False)
        End Try
    End Sub

    Private Sub RegistrodePedidos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        ' The form starts in mode 0, which lists only open records.
        dtModo.SelectedIndex = 0
        HtmlString.FormBaccolor(Me)
        DesactivaMenuEmergente()
    End Sub

    Private Sub RegistrodePedidos_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The form is disposed when closed, so the instance cannot be shown again.
        Dispose()
    End Sub

    Private Sub RegistrodePedidos_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter starts the same search as the Buscar button.
            btnBuscar_Click(sender, e)
        End If
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        ' Annulled records are refused here, so they can never be opened for editing.
        If LstDetalle.SelectedItems(0).SubItems(9).Text = CajaChicaEstados.EST_ANULADA Then
            MsgBox("Esta liquidación de cajachica esta anulada", MsgBoxStyle.Information, "Mensaje")
            Exit Sub
        End If
        EditarPedido()
    End Sub

    Private Sub mnuVerPDF_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuVerPDF.MenuItemActivated
        PDF()
    End Sub

    Private Sub btnPdfExportar_Click(sender As Object, e As EventArgs) Handles btnPdfExportar.Click
        PDF()
    End Sub

    ''' <summary>
    ''' Shared by the PDF menu item, the PDF button and the print button. The id is checked the same
    ''' way as in the Excel export.
    ''' </summary>
    Private Sub PDF()
        Try
            If LstDetalle.SelectedItems Is Nothing OrElse LstDetalle.SelectedItems.Count = 0 Then
                MessageBox.Show("Seleccione una caja chica primero.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim idCaja As Integer
            If Not Integer.TryParse(LstDetalle.SelectedItems(0).Text, idCaja) OrElse idCaja <= 0 Then
                MessageBox.Show("La caja seleccionada no tiene un ID válido.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            CajaChicaPdfDialogo.MostrarDialogoVisualizacion(Me, idCaja, Me.DockPanel)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub ActualizaPedido(ByVal Lst As ListView)
        Dim dT As Data.DataSet = New Data.DataSet
        ' Sub-items 0 and 1 are used as terminal and sale ids. Sub-items 3 and 15 are updated only
        ' when exactly one row matches.
        dT = BDTools.CargaDS("select Compromisos, Estado from tbl_pedidoh WHERE id_terminal=" & Lst.SelectedItems(0).Text & " AND id_venta=" & Lst.SelectedItems(0).SubItems(1).Text & "")
        If dT.Tables(0).Rows.Count = 1 Then
            Lst.SelectedItems(0).SubItems(3).Text = dT.Tables(0).Rows(0).Item(0).ToString
            Lst.SelectedItems(0).SubItems(15).Text = dT.Tables(0).Rows(0).Item(1).ToString
        End If
        dT.Dispose()
    End Sub

    Private Sub mnuanular_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuanular.MenuItemActivated
        Anula()

    End Sub

    Private Sub btnanular_Click(sender As Object, e As EventArgs) Handles btnanular.Click
        Anula()
    End Sub

    ''' <summary>
    ''' Anula una caja chica desde el listado.
    ''' Solo procede si el usuario logueado es ADMINISTRADOR. Si no lo es, pide su
    ''' PIN para autorizar y luego registra en tbl_cajachica_auditoria el usuario
    ''' que autorizó la anulación.
    ''' </summary>
    Private Sub Anula()
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        Dim idStr As String = LstDetalle.SelectedItems(0).Text
        Dim id As Integer
        ' A selection whose id is not numeric is ignored without any message.
        If Not Integer.TryParse(idStr, id) Then Exit Sub

        If MsgBox("¿Desea ANULAR la caja chica #" & idStr & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Anular caja chica") <> MsgBoxResult.Yes Then Exit Sub

        Dim usuarioAutoriza As String
        ' An administrator authorizes with their own user name. Otherwise the PIN dialog supplies
        ' the authorizing user, and an empty result means cancelled.
        If CajaChicaEstados.EsAdministradorActual() Then
            usuarioAutoriza = BDTools._usuarioLogueado
        Else
            usuarioAutoriza = CajaChicaEstados.PedirPinAdministrador(Me, "Caja Chica #" & idStr,
                                                    "Anular caja chica — requiere administrador")
            If String.IsNullOrEmpty(usuarioAutoriza) Then
                MsgBox("Anular la caja chica requiere autorización de un ADMINISTRADOR.",
                       MsgBoxStyle.Exclamation, "Autorización")
                Exit Sub
            End If
        End If

        Dim tran As MySqlTransaction = Nothing
        Try
            tran = DatabaseHelper.BeginTransaction()
            ' Sets a session variable on the transaction's connection before the UPDATE, so SQL
            ' run later on that connection can read who authorized the change.
            DatabaseHelper.ExecuteNonQuery(tran,
                "SET @cajachica_cierre_autoriza = @a",
                MySqlParameterHelper.CreateParameter("@a", usuarioAutoriza, Nothing))
            DatabaseHelper.ExecuteNonQuery(tran,
                "UPDATE tbl_cajachicah SET estado=99 WHERE id=@id",
                MySqlParameterHelper.CreateParameter("@id", id, Nothing))
            ' usuario records the logged-in user and detalle records the authorizer. The two
            ' differ when a PIN was used.
            DatabaseHelper.ExecuteNonQuery(tran,
                "INSERT INTO tbl_cajachica_auditoria (id_caja, usuario, accion, detalle) " &
                "VALUES (@id, @u, 'ANULAR', @d)",
                MySqlParameterHelper.CreateParameter("@id", id, Nothing),
                MySqlParameterHelper.CreateParameter("@u", If(BDTools._usuarioLogueado, ""), Nothing),
                MySqlParameterHelper.CreateParameter("@d", "Anulado desde listado; autoriza: " & usuarioAutoriza, Nothing))
            DatabaseHelper.CommitTransaction(tran)
            ' Clearing tran after the commit keeps the Catch block from trying to roll back a
            ' transaction that has already been committed.
            tran = Nothing
        Catch ex As Exception
            If tran IsNot Nothing Then
                ' Errors during rollback are swallowed, so the message shows the original failure.
                Try : DatabaseHelper.RollbackTransaction(tran) : Catch : End Try
            End If
            EventLogHelper.LogError("registrodecajachica.Anula", ex, idStr)
            MsgBox("No se pudo anular: " & ex.Message, MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End Try

        MsgBox("Caja chica #" & idStr & " anulada.", MsgBoxStyle.Information, "Anulación")
        ' The list is reloaded so the row shows its new status and colour.
        Pedidos()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        ' Diseño: imprimir = PDF (misma acción que btnPdfExportar)
        PDF()
    End Sub

End Class
