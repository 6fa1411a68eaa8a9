''' <summary>
''' Lists inventory movements for a date range in one of three views chosen in dtModo and lets the
''' user act on the selected row. The views are header rows, detail rows, or per-article totals.
''' BuscarTtrasac builds a SQL query from the filter controls and fills LstDetalle. The other
''' handlers read the selected row by fixed column positions: almacén in column 0, clase in column
''' 2, movement type id in column 3 and voucher in column 5. Those positions hold only in the header
''' and detail views, so PDF, annulment and opening the document reject the grouped view. Toolbar
''' and menu states are switched off by each search and switched back on by row selection.
''' </summary>
Public Class MovimientodeInventario
    ''' <summary>
    ''' Shows or hides the date range boxes, the class combo and their labels together.
    ''' </summary>
    Private Sub ActivaControles(ByVal Opcion As Boolean)
        Label1.Visible = Opcion
        Label2.Visible = Opcion
        Label3.Visible = Opcion
        Label5.Visible = Opcion
        TxtDesde.Visible = Opcion
        TxtHasta.Visible = Opcion
        DtClase.Visible = Opcion
    End Sub
    ''' <summary>
    ''' Builds the query for the current dtModo index: 0 reads vw_inventah, 1 reads vw_inventad with
    ''' an extra description filter, and 2 returns grouped totals. Each filter is appended to STR,
    ''' with " AND" in front only when STR already holds something. STR is then attached after the
    ''' date BETWEEN clause.
    ''' </summary>
    Public Sub BuscarTtrasac()
        Dim STR As String = ""
        ' Export, PDF and annul stay disabled until a row is selected again (LstDetalle_MouseUp)
        ' or until rows exist (for export, further down).
        ActivaTools(False)
        ' Clearing the list raises no SelectedIndexChanged, so the validate menu is switched off here.
        mnuValidarIngreso.Enabled = False
        Dim Trasac As String = ""
        '___________________________________________ MOSTRAR POR CABECERA
        If dtModo.SelectedIndex = 0 Then
            'FILTRO DE ALMACEN
            If DtAlm.Text.Trim.Length > 0 Then
                ' With a warehouse and a client filled in, STR becomes "  id_almacen in('3') AND
                ' SOCIO like '%ana%'". The leading " and " is added at the end.
                STR = STR &
        IIf(Len(STR.Trim()) > 0, " AND", "") &
        "  id_almacen in('" & DtAlm.SelectedValue & "')"
            End If
            'FILTRO DE CLASE
            If DtClase.SelectedValue = 0 Then
                If DtClase.Text.Trim.Length > 0 Then
                    STR = STR &
        IIf(Len(STR.Trim()) > 0, " AND", "") &
        "  clasemov in('Ingreso','Salida')"
                End If
            Else
                If DtClase.Text.Trim.Length > 0 Then
                    STR = STR &
       IIf(Len(STR.Trim()) > 0, " AND", "") &
       "  clasemov in('" & DtClase.Text.Replace("'", "''") & "')"
                End If
            End If
            'FILTRO DE VOUCHER
            Dim vouchers As String = String.Join(",", System.Text.RegularExpressions.Regex.Replace(TxtVoucher.Text, "[^0-9,]", "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
            If vouchers.Length > 0 Then
                STR = STR &
        IIf(Len(STR.Trim()) > 0, " AND", "") &
       "  Voucher in(" & vouchers & ")"
            End If
            'FILTRO DE CLIENTE
            If TxtCliente.Text.Trim.Length > 0 Then
                STR = STR &
        IIf(Len(STR.Trim()) > 0, " AND", "") &
       "  SOCIO like '%" & TxtCliente.Text.Replace("\", "\\").Replace("'", "''") & "%'"
            End If
            ' The filter list always follows the date condition, so it needs its own leading " and
            ' ".
            If STR.Trim.Length > 0 Then
                STR = " and " & STR
            End If
            ' CDate parses the text of both boxes, and the result is formatted as yyyy-MM-dd for
            ' the query. Text that is not a date makes CDate throw before any query runs.
            Trasac = "SELECT * FROM vw_inventah where fecha between '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" & STR & " order by id_almacen,fecha,hora"
            '___________________________________________ MOSTRAR POR DETALLE
        ElseIf dtModo.SelectedIndex = 1 Then
            'FILTRO DE ALMACEN
            If DtAlm.Text.Trim.Length > 0 Then
                STR = STR &
                IIf(Len(STR.Trim()) > 0, " AND", "") &
        "  id_almacen in('" & DtAlm.SelectedValue & "')"
            End If
            'FILTRO DE CLASE
            If DtClase.SelectedValue = 0 Then
                If DtClase.Text.Trim.Length > 0 Then
                    STR = STR &
        IIf(Len(STR.Trim()) > 0, " AND", "") &
        "  clasemov in('Ingreso','Salida')"
                End If
            Else
                If DtClase.Text.Trim.Length > 0 Then
                    STR = STR &
       IIf(Len(STR.Trim()) > 0, " AND", "") &
       "  clasemov in('" & DtClase.Text.Replace("'", "''") & "')"
                End If
            End If
            'FILTRO DE VOUCHER
            Dim vouchers As String = String.Join(",", System.Text.RegularExpressions.Regex.Replace(TxtVoucher.Text, "[^0-9,]", "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
            If vouchers.Length > 0 Then
                STR = STR &
        IIf(Len(STR.Trim()) > 0, " AND", "") &
       "  Voucher in(" & vouchers & ")"
            End If
            'FILTRO DE CLIENTE
            If TxtCliente.Text.Trim.Length > 0 Then
                STR = STR &
        IIf(Len(STR.Trim()) > 0, " AND", "") &
       "  SOCIO like '%" & TxtCliente.Text.Replace("\", "\\").Replace("'", "''") & "%'"
            End If
            'FILTRO DE DESCRIPCION DE ARTICULO
            If TxtCom.Text.Trim.Length > 0 Then
                STR = STR &
        IIf(Len(STR.Trim()) > 0, " AND", "") &
       "  descripcion like '%" & TxtCom.Text.Replace("\", "\\").Replace("'", "''") & "%'"
            End If
            If STR.Trim.Length > 0 Then
                STR = " and " & STR
            End If
            Trasac = "SELECT * FROM vw_inventad where fecha between '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" & STR & " order by id_almacen,fecha,hora"
        ElseIf dtModo.SelectedIndex = 2 Then
            ' The grouped view ignores every filter except the dates, which it takes from the
            ' Value of the date boxes. It sums cantidad per class and article into a column named
            ' Unidades.
            Trasac = "Select Clasemov, id_articulo, Descripcion, SUM(cantidad) Unidades from vw_inventad WHERE fecha BETWEEN '" & Format(TxtDesde.Value, "yyyy-MM-dd") & "' AND '" & Format(TxtHasta.Value, "yyyy-MM-dd") & "' GROUP BY Clasemov, id_articulo ORDER BY Clasemov, id_articulo"
        End If
        ListViewLS(LstDetalle, Trasac, False, "", 0, -1)
        ' Export is offered only when the search returned rows.
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub

    Private Sub lstDetalle_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LstDetalle.ColumnClick
        ' Sorts the list by the clicked column through SortMyListView.
        SortMyListView(LstDetalle, e.Column, False, True, False)
    End Sub

    Private Sub lstDetalle_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LstDetalle.DoubleClick
        ' Opening the document needs the header view's column layout. The almacén and voucher
        ' columns are converted with CInt, and the clase column is passed as text.
        If dtModo.SelectedIndex = 0 Then
            Inventario.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            Inventario.CargaDocumento(CInt(Me.LstDetalle.SelectedItems(0).Text), Me.LstDetalle.SelectedItems(0).SubItems(2).Text, CInt(Me.LstDetalle.SelectedItems(0).SubItems(5).Text))
        Else
            MsgBox("Debe estar en modo resumido de la navegación para ver el formulario del transacción", vbInformation, "Mensaje")
        End If
    End Sub
    ''' <summary>
    ''' Switches every row or export action at once. Callers pass False before work that changes the
    ''' list.
    ''' </summary>
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnPdfExportar.Enabled = Opcion
        btnanular.Enabled = Opcion
        mnuAnular.Enabled = Opcion
        mnuVerPDF.Enabled = Opcion
    End Sub

    ''' <summary>
    ''' Sets export from the list's row count alone; the Opcion argument does not affect the result.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Setting dtModo to 0 here also runs dtModo_SelectedIndexChanged, which sets Label7. The class
    ''' list and the warehouses with estado=1 are loaded, and all actions start disabled.
    ''' </summary>
    Private Sub MovimientodeInventario_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ToolStrip.BackColor = Main.DockPanel.BackColor
        dtModo.SelectedIndex = 0
        LstDetalle.Dock = DockStyle.Fill
        Cargar_Combo(DtClase, "Select id, Descripcion from tbl_clases order by id")
        Cargar_Combo(DtAlm, "select id,descripcion from tbl_almacenes where estado=1")
        FormBaccolor(Me)
        ActivaTools(False)
    End Sub

    ''' <summary>
    ''' Disposes the form as soon as it closes.
    ''' </summary>
    Private Sub Stock_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        BuscarTtrasac()
    End Sub

    Private Sub btnanular_Click(sender As Object, e As EventArgs) Handles btnanular.Click
        AnularVoucher()
    End Sub

    ' ============================================================
    ' Anula un movimiento que está FUERA del documento que lo
    ' originó. El movimiento se elimina y el stock se recalcula.
    ' ============================================================
    Private Sub AnularVoucher()
        Try
            ' Nothing is attempted without a selected row.
            If LstDetalle.SelectedItems.Count = 0 Then
                MessageBox.Show("Seleccione el movimiento que desea anular.", "Anular movimiento", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            ' Detalle (vw_inventad) keeps these positions too; only "Detalle resumido" does not.
            If dtModo.SelectedIndex = 2 Then
                MessageBox.Show("Debe estar en modo resumen o detalle de la navegación para anular un movimiento.", "Anular movimiento", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' Reads almacén, clase and voucher from columns 0, 2 and 5 of the selected row.
            Dim item As ListViewItem = LstDetalle.SelectedItems(0)
            Dim idAlmacen As String = item.Text.Trim()
            Dim clase As String = item.SubItems(2).Text.Trim()
            Dim voucher As String = item.SubItems(5).Text.Trim()

            ' No anulamos lo que no sabemos reconstruir: por ahora
            ' solo sabemos revertir ingresos y salidas simples.
            If clase <> "Ingreso" AndAlso clase <> "Salida" Then
                MessageBox.Show($"No se sabe cómo anular un movimiento de clase '{clase}'.", "Anular movimiento", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Si el movimiento vino de otro documento, no se anula
            ' por aquí: dejaría al documento de origen colgando y sin
            ' el stock que este había prometido.
            Dim origen As String = OrigenExterno(idAlmacen, clase, voucher)
            If origen <> "" Then
                MessageBox.Show(origen, "El movimiento no se puede anular desde aquí", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Button2, No, is the default, so pressing Enter cancels the annulment.
            If MessageBox.Show(
                $"Se va a anular el {clase.ToLower()} N° {voucher} del almacén {idAlmacen}." & vbCrLf & vbCrLf &
                "El movimiento se elimina y el stock se recalcula. No se puede deshacer." & vbCrLf & vbCrLf &
                "¿Continuar?",
                "Confirmar anulación",
                MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                Return
            End If

            ' ------------------------------------------------------
            ' Un ingreso no se anula si eso deja el stock en
            ' negativo. Se consulta antes y, si hay artículos en
            ' conflicto, se exporta su detalle.
            ' ------------------------------------------------------
            If clase = "Ingreso" Then
                ' Calls sp_anulavale with an empty last argument as a check only. Any returned row
                ' is treated as an article that would go negative, and an empty result lets the
                ' annulment proceed. Salidas skip this check.
                Dim sqlsaldo As String = "CALL sp_anulavale(" & idAlmacen & ", '" & clase & "', " & voucher & ",'')"
                Using ds As DataSet = BDTools.CargaDS(sqlsaldo)
                    If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                        MessageBox.Show(
                            "No se puede anular este ingreso: dejaría el stock en negativo, porque ya se despachó parte de lo que trajo." & vbCrLf & vbCrLf &
                            "Se abrirá el detalle de los artículos en conflicto.",
                            "Anulación bloqueada",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' The "N" format gives a GUID with no hyphens, so every conflict export
                        ' gets its own file under Declaraciones.Ruta.
                        Dim ruta As String = System.IO.Path.Combine(Declaraciones.Ruta, "anulacion_" & Guid.NewGuid().ToString("N") & ".xlsx")
                        ' The export runs the same check query again and writes its result to that
                        ' file, then the annulment stops.
                        ExportarXML.ExportarDataSet(sqlsaldo, ruta, True)
                        Return
                    End If
                End Using
            End If

            ' UpdateRegistrosS returning False stops the process with an error message, and the
            ' list is not refreshed.
            Dim sql As String = "CALL Sp_AnularVoucher(" & idAlmacen & ", '" & clase & "', " & voucher & ")"
            If Not BDTools.UpdateRegistrosS(sql) Then
                MessageBox.Show("No se pudo anular el movimiento. Revise el registro de eventos.", "Anular movimiento", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"{clase} N° {voucher} anulado.", MessageBoxEffects.MessageType.Hability)
            ' Refreshing re-runs the last filters, so the annulled row disappears and the row
            ' actions are disabled again.
            BuscarTtrasac()
        Catch ex As Exception
            ' Any exception from the lookups, the check or the annulment is logged under this
            ' method's name and then shown to the user.
            EventLogHelper.LogError("MovimientodeInventario.AnularVoucher", ex, Nothing)
            MessageBox.Show("Ocurrió un error al anular el movimiento:" & vbCrLf & vbCrLf & ex.Message, "Anular movimiento", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Si el movimiento salió de una compra (recepción de OC), anularlo
    ' desde kardex dejaría la orden como "Recibido" y la cuenta por
    ' pagar viva. Lo correcto es bajarlo desde Abastecimiento. Por eso
    ' acá se informa y no se deja anular.
    Private Function OrigenExterno(ByVal idAlmacen As String, ByVal clase As String, ByVal voucher As String) As String
        ' Looks for the header row of this exact movement whose Referencia2 starts with "OC-".
        Dim sql As String =
            "select h.Referencia1, h.Referencia2 " &
            "from tbl_inventah h " &
            " where h.id_almacen=" & idAlmacen &
            "   and h.ClaseMov='" & clase.Replace("'", "''") & "'" &
            "   and h.Voucher=" & voucher &
            "   and h.Referencia2 like 'OC-%'"
        Using ds As DataSet = BDTools.CargaDS(sql)
            ' No DataSet, no table or no matching row all mean there is no external origin.
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return ""
            ' Only the first matching row is used for the message.
            Dim recepcion As String = ds.Tables(0).Rows(0)("Referencia1").ToString.Trim
            Dim ordenCompra As String = ds.Tables(0).Rows(0)("Referencia2").ToString.Trim
            ' The "OC-" prefix is removed for display, so Referencia2 "OC-120" is shown as order
            ' 120.
            Return $"Este movimiento lo generó la recepción {recepcion} de la orden de compra {ordenCompra.Replace("OC-", "")}." & vbCrLf & vbCrLf &
                   "Si se anula desde aquí, la mercadería sale del almacén pero la orden de compra sigue figurando como recibida y su cuenta por pagar sigue viva." & vbCrLf & vbCrLf &
                   "La baja debe hacerse desde Abastecimiento, sobre la recepción."
        End Using
    End Function

    Private Sub btnPdfExportar_Click(sender As Object, e As EventArgs) Handles btnPdfExportar.Click
        PDF()
    End Sub
    Private Sub PDF()
        Try
            ' The grouped view has no almacén or voucher columns, so the PDF cannot be requested
            ' from it.
            If dtModo.SelectedIndex = 2 Then
                MsgBox("Debe estar en modo resumen o detalle de la navegación para ver el PDF del movimiento", vbInformation, "Mensaje")
                Exit Sub
            End If
            ' PdfVale receives almacén, voucher and clase, in that order.
            Dim PDFPath As String = PDFInvocador.PdfVale(CInt(Me.LstDetalle.SelectedItems(0).Text), CInt(Me.LstDetalle.SelectedItems(0).SubItems(5).Text), Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
            ' The title looks like "Salida en Alm. 2  Nro. 15", built from the same three columns.
            Dim vTitle As String = Me.LstDetalle.SelectedItems(0).SubItems(2).Text & " en Alm. " & Me.LstDetalle.SelectedItems(0).Text & "  Nro. " & Me.LstDetalle.SelectedItems(0).SubItems(5).Text

            FormReportPDFViewer.MostrarPDF(PDFPath, vTitle, DockPanel)
        Catch ex As Exception
            ' Any failure, including having no selected row, is shown only as a message box.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        ' Closes an already open Inventario form before reopening it. The Tag "Nuevo" marks this
        ' path, while a double-click calls CargaDocumento instead.
        If EstaAbierto(Inventario) = True Then
            Inventario.Close()
        End If
        Inventario.Tag = "Nuevo"
        Inventario.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ' Actions are disabled while the list is exported.
        ActivaTools(False)
        Dim obi As New xmlClassExport
        ' ExportListView turns the visible list into a string, and that string is handed to the
        ' spreadsheet opener.
        Dim SQL As String = obi.ExportListView(Me.LstDetalle)

        ExcelXmlExporter.OpenWithSpreadsheetApp(SQL)

        ' ActivaTools(True) re-enables every action. ActivaToolsP then resets export to follow the
        ' row count.
        ActivaTools(True)
        ActivaToolsP(True)
    End Sub

    Private Sub dtModo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dtModo.SelectedIndexChanged
        ' Only the header view uses Label7 as "Referencia del movimiento"; the other views label
        ' it as the article description.
        If Me.dtModo.SelectedIndex = 0 Then
            Label7.Text = "Referencia del movimiento"
        Else
            Label7.Text = "Descripción de articulo"
        End If
        Me.Refresh()
    End Sub

    Private Sub mnuVerPDF_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuVerPDF.MenuItemActivated
        PDF()
    End Sub

    Private Sub mnuAnular_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuAnular.MenuItemActivated
        AnularVoucher()
    End Sub
    Private Sub LstDetalle_MouseUp(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseUp
        ' Row actions become enabled once a row is selected. Nothing here disables them; that is
        ' done by ActivaTools(False) when a search runs.
        If LstDetalle.SelectedItems.Count > 0 Then
            btnPdfExportar.Enabled = True
            mnuVerPDF.Enabled = True
            btnanular.Enabled = True
            mnuAnular.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' This also fires when the selection clears; the validate menu is then switched off.
    ''' </summary>
    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged
        Try
            If LstDetalle.SelectedItems.Count = 0 Then
                mnuValidarIngreso.Enabled = False
                Exit Sub
            End If
            ' Reads the transferencia flag of the row's movement type, using clase from column 2
            ' and the type id from column 3. IFNULL makes a missing type count as 0.
            Dim esTransf As Integer = CInt(BuscarDato("select IFNULL((SELECT transferencia FROM tbl_tipmov WHERE  clase='" & LstDetalle.SelectedItems(0).SubItems(2).Text & "' AND id=" & LstDetalle.SelectedItems(0).SubItems(3).Text & "),0) t", 0))
            If esTransf = 1 Then
                ' VouDestino stays 0 until the transfer has an entry voucher at the destination.
                ' Only then is validation offered.
                Dim yaValidada As Integer = CInt(BuscarDato("select ifnull((SELECT VouDestino FROM tbl_inventah WHERE AlmDestino>0 and id_almacen=" & LstDetalle.SelectedItems(0).Text & " AND clasemov='" & LstDetalle.SelectedItems(0).SubItems(2).Text & "' AND Voucher=" & LstDetalle.SelectedItems(0).SubItems(5).Text & "),0)", 0))
                If yaValidada = 0 Then
                    If esTransf = 0 Then
                        mnuValidarIngreso.Enabled = False
                    Else
                        mnuValidarIngreso.Enabled = True
                    End If
                Else
                    mnuValidarIngreso.Enabled = False
                End If
            Else
                mnuValidarIngreso.Enabled = False
            End If
        Catch ex As ArgumentOutOfRangeException

        End Try

    End Sub

    Private Sub mnuValidarIngreso_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuValidarIngreso.MenuItemActivated
        ' Sp_validarTransf receives almacén and voucher, and its returned value is shown as the
        ' new entry voucher number.
        Dim NewVoucher As String = BuscarDato("Call Sp_validarTransf(" & LstDetalle.SelectedItems(0).Text & "," & LstDetalle.SelectedItems(0).SubItems(5).Text & ")", 0)
        MsgBox("Se validó la transferencia. Vale de ingreso:" & NewVoucher)
        ' The menu is disabled straight away. Selecting the row again re-runs the check in
        ' LstDetalle_SelectedIndexChanged.
        mnuValidarIngreso.Enabled = False
    End Sub

End Class
