' Lists collection vouchers from a receivables-payments view, filtered by a date range, series,
' document numbers and customer text, and loads them into LstDetalle. For users with manager
' access it also draws a summary dashboard next to the list. The search button or the Enter key
' calls Vouchers, which turns the toolbar off, builds the SQL, fills the list, paints the summary
' and then turns the toolbar back on. Mouse-up on a selected row turns on the Edit and View PDF
' context items, and losing focus turns them off again. Edit, PDF and New open other forms as
' documents in the same DockPanel.
Imports WeifenLuo.WinFormsUI.Docking
Imports System.IO

Public Class RegistrodeVouchers

    ''' <summary>
    ''' Turns the Excel, search and PDF buttons on or off together, so they cannot be clicked while
    ''' a search or export is running.
    ''' </summary>
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btnPdfExportar.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Sets Excel from the row count, not from the argument, so after an empty search Excel stays
    ''' off while search and PDF are on.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Turns every context item off first, then PediFact turns the two handled items back on.
    ''' </summary>
    Private Sub MouseEvento()
        DesactivaMenuEmergente()
        PediFact()
    End Sub

    Private Sub PediFact()
        ' "0" is converted to Integer 0 when passed to ValidaEstado, so the 99/5 branch is not
        ' taken.
        Dim Estado As String = "0"
        Dim Tipo As String = "", serie As String = ""
        ValidaEstado(Tipo, Estado, serie)
    End Sub
    Private Sub ValidaEstado(xtdoc As String, xest As Integer, xStock As String)
        ' Even when 99 or 5 disables the menu, the next two lines enable View PDF and Edit, so
        ' both end up on.
        If xest = 99 Or xest = 5 Then DesactivaMenuEmergente()
        mnuVerPDF.Enabled = True
        mnuEditar.Enabled = True
    End Sub
    Private Sub DesactivaMenuEmergente()
        ' Items are iterated as Object and set through late binding, which only compiles with
        ' Option Strict off.
        For Each m As Object In Me.mnuVoucher.MenuItems
            m.enabled = False
        Next
    End Sub


    Private Sub Vouchers()
        ActivaTools(False)
        ' Starts as a single space, and the Trim length checks decide whether a joining " AND" is
        ' needed, so the first filter gets none.
        Dim CondicionSeries As String = " "

        If TxtIdSerie.Text.Length > 0 Then
            ' Comma input becomes an IN list, so "F001,F002" gives serie in('F001','F002'). Quotes
            ' are doubled first so they stay inside the literals.
            CondicionSeries = CondicionSeries & IIf(Len(CondicionSeries.Trim) > 0, " AND", "") & "  serie in('" & TxtIdSerie.Text.Replace("'", "''").Replace(",", "','") & "')"
        End If
        If TxtIdDocumento.Text.Length > 0 Then
            CondicionSeries = CondicionSeries & IIf(Len(CondicionSeries.Trim) > 0, " AND", "") & "  documento in('" & TxtIdDocumento.Text.Replace("'", "''").Replace(",", "','") & "')"
        End If
        If TxtCliente.Text.Trim.Length > 0 Then
            ' The customer text is matched as a substring of either RazonSocial or comercial.
            CondicionSeries = CondicionSeries & IIf(Len(CondicionSeries.Trim) > 0, " AND", "") & "  (RazonSocial like '%" & TxtCliente.Text.Replace("'", "''") & "%' or comercial like '%" & TxtCliente.Text.Replace("'", "''") & "%')"
        End If

        ' fecha is cast to date so every row on the Hasta day is included. CDate raises an
        ' exception on text that is not a date.
        Dim xsql As String = "select * from vw_cuentasxcobrarabonos where cast(fecha as date) between '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" &
                   IIf(Len(CondicionSeries.Trim) > 0, " AND ", "") & CondicionSeries &
                   " Order by fecha desc, tipdoc,serie,documento "

        ' The summary below reads its figures back from these list rows, not from the query.
        ModListview.ListViewLS(LstDetalle, xsql, False, "", 0, -1)

        PintarResumenVouchers()


        ActivaTools(True)
        ' Runs after ActivaTools(True) so the Excel button ends up reflecting the row count.
        ActivaToolsP(False)
    End Sub

    ''' <summary>
    ''' Resumen de vouchers: cuenta total, total cobrado, desglose por medio de pago y top clientes.
    ''' </summary>
    Private Sub PintarResumenVouchers()
        ' Non-manager users get the list with no summary panel.
        If Not Edocument.AcesoGerente() Then Exit Sub
        Try
            ' KPIs + Sección «Por medio de pago» + Sección «Top clientes» unidas
            Dim P As Panel = ResumenHelper.ObtenerOcrearPanelResumen(Me, LstDetalle, 250)

            ' Detectar columnas relevantes
            Dim iMonto As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle,
                "monto", "Monto", "Abono", "Importe", "Pagado")
            ' The checks below treat a negative index as a missing column, and that column's
            ' section is then skipped.
            Dim iMedio As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle,
                "medio", "Medio", "Metodo", "Método", "FormaPago")
            Dim iCliente As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle,
                "razonsocial", "RazonSocial", "Cliente")

            ' Acumular
            Dim totalRecibos As Integer = LstDetalle.Items.Count
            Dim totalCobrado As Double = 0
            Dim xPorMedio As New Dictionary(Of String, Double)
            Dim xCantPorMedio As New Dictionary(Of String, Integer)
            Dim xPorCliente As New Dictionary(Of String, Double)

            For Each lVi As ListViewItem In LstDetalle.Items
                ' Stays 0 when the amount column is missing, so the row still counts as a voucher
                ' but adds nothing to the totals.
                Dim mMonto As Double = 0
                If iMonto >= 0 AndAlso iMonto < lVi.SubItems.Count Then
                    ResumenHelper.TryParseImporte(lVi.SubItems(iMonto).Text, mMonto)
                End If
                totalCobrado += mMonto

                If iMedio >= 0 AndAlso iMedio < lVi.SubItems.Count Then
                    Dim xMedio As String = lVi.SubItems(iMedio).Text.Trim
                    If xMedio.Length > 0 Then
                        ' The first time a method appears it seeds both dictionaries, which keeps
                        ' their keys in step for the count lookup later. For example, rows Card
                        ' 50, Card 30 and Cash 20 give Card 80 with count 2 and Cash 20 with count
                        ' 1.
                        If Not xPorMedio.ContainsKey(xMedio) Then
                            xPorMedio(xMedio) = 0
                            xCantPorMedio(xMedio) = 0
                        End If
                        xPorMedio(xMedio) += mMonto
                        xCantPorMedio(xMedio) += 1
                    End If
                End If

                If iCliente >= 0 AndAlso iCliente < lVi.SubItems.Count Then
                    Dim xCli As String = lVi.SubItems(iCliente).Text.Trim
                    If xCli.Length > 0 Then
                        ' Rows with a blank customer name are left out of the ranking but still
                        ' count toward the total collected.
                        If Not xPorCliente.ContainsKey(xCli) Then xPorCliente(xCli) = 0
                        xPorCliente(xCli) += mMonto
                    End If
                End If
            Next

            ' Construir secciones
            Dim xSecs As New List(Of ResumenHelper.Seccion)

            ' Sección principal
            xSecs.Add(New ResumenHelper.Seccion With {
                .Titulo = "Resumen vouchers",
                .Icono = "📊",
                .Items = {
                    New ResumenHelper.KpiItem With {.Etiqueta = "Vouchers",
                         .Valor = String.Format("{0:N0}", totalRecibos)},
                    New ResumenHelper.KpiItem With {.Etiqueta = "Total cobrado",
                         .Valor = "S/ " & ResumenHelper.FormatoCompacto(totalCobrado),
                         .Bold = True}
                }.ToList
            })

            ' Sección medios
            If xPorMedio.Count > 0 Then
                Dim xSecM As New ResumenHelper.Seccion With {
                    .Titulo = "Por medio de pago",
                    .Icono = "💳"
                }
                ' Lists methods from the highest amount down, with the count in brackets, such as
                ' "Card (2)".
                For Each xKvp As KeyValuePair(Of String, Double) In
                    xPorMedio.OrderByDescending(Function(kv) kv.Value)
                    xSecM.Items.Add(New ResumenHelper.KpiItem With {
                        .Etiqueta = String.Format("{0} ({1})", xKvp.Key, xCantPorMedio(xKvp.Key)),
                        .Valor = "S/ " & ResumenHelper.FormatoCompacto(xKvp.Value)})
                Next
                xSecs.Add(xSecM)
            End If

            ' Sección top clientes (top 3)
            If xPorCliente.Count > 0 Then
                Dim xSecC As New ResumenHelper.Seccion With {
                    .Titulo = "Top clientes",
                    .Icono = "🏆"
                }
                For Each xKvp As KeyValuePair(Of String, Double) In
                    xPorCliente.OrderByDescending(Function(kv) kv.Value).Take(3)
                    Dim xNombre As String = xKvp.Key
                    ' A 30-character name is shown as its first 24 characters plus an ellipsis.
                    If xNombre.Length > 24 Then xNombre = xNombre.Substring(0, 24) & "…"
                    xSecC.Items.Add(New ResumenHelper.KpiItem With {
                        .Etiqueta = xNombre,
                        .Valor = "S/ " & ResumenHelper.FormatoCompacto(xKvp.Value)})
                Next
                xSecs.Add(xSecC)
            End If

            ResumenHelper.PintarDashboard(P, xSecs)
        Catch ex As Exception
            ' Any failure while building the dashboard is logged and swallowed, so the list stays
            ' usable.
            EventLogHelper.LogError("RegistrodeVouchers.PintarResumen", ex, Nothing)
        End Try
    End Sub

    Private Sub RegistrodeVouchers_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        MyBase.Dispose()
    End Sub
    Private Sub RegistrodeVouchers_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Pressing Enter on the form runs the same search as the button.
        If e.KeyCode = Keys.Enter Then
            btnBuscar_Click(sender, e)
        End If
    End Sub
    Private Sub RegistrodeVouchers_Load(sender As Object, e As EventArgs) Handles Me.Load
        LstDetalle.Dock = DockStyle.Fill
        dtModo.SelectedIndex = 0
        HtmlString.FormBaccolor(Me)
        ' The context menu starts disabled until a row is selected with the mouse.
        DesactivaMenuEmergente()
    End Sub


    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        editar()
    End Sub
    Private Sub editar()
        Dim FEditVoucher As New EditarVoucherCobranza()
        ' The first selected row's text is taken as the voucher ID through CInt, so a row must be
        ' selected and its text must be numeric.
        FEditVoucher.Carga(CInt(LstDetalle.SelectedItems(0).Text))
        FEditVoucher.Show(Me.DockPanel, DockState.Document)

    End Sub
    Private Sub DeshabilitaBotones(ByVal Opcion As Boolean)
        LstDetalle.Items.Clear()

    End Sub


    Private Sub LstDetalle_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles LstDetalle.LostFocus
        DesactivaMenuEmergente()
    End Sub

    ''' <summary>
    ''' The menu is only re-enabled when mouse-up leaves at least one row selected.
    ''' </summary>
    Private Sub LstDetalle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LstDetalle.MouseUp
        If LstDetalle.SelectedItems.Count > 0 Then
            MouseEvento()
        End If
    End Sub


    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Vouchers()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click

        ' The buttons are off during the export, then Excel is set again from the row count.
        ActivaTools(False)
        Dim xmlexport As New xmlClassExport
        Dim NombreArchivo As String = xmlexport.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(NombreArchivo)
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub btnPdfExportar_Click(sender As Object, e As EventArgs) Handles btnPdfExportar.Click
        PDF()
    End Sub
    Private Sub PDF()
        Try
            Dim xPDF As String = ""
            ' Builds the PDF for the selected voucher under Ruta. The viewer opens only if the
            ' returned path exists on disk.
            xPDF = PDFInvocador.PdfVoucher(CInt(LstDetalle.SelectedItems(0).Text), Ruta)
            If File.Exists(xPDF) Then
                FormReportPDFViewer.MostrarPDF(xPDF, $"Voucher {LstDetalle.SelectedItems(0).Text}", Me.DockPanel)
            End If
        Catch ex As Exception
            ' Any exception, including having no row selected, is shown in the main window's
            ' status label instead of as a dialog.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error inesperado: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub mnuVerPDF_MenuItemActivated(ByVal sender As System.Object, ByVal e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuVerPDF.MenuItemActivated
        PDF()
    End Sub

    Private Sub mnuEditar_MenuItemActivated(ByVal sender As System.Object, ByVal e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuEditar.MenuItemActivated
        editar()
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Dim Frm As New Cuentasxcobrar
        ' Opens a new entry form as a document; this list is not refreshed afterwards.
        Frm.Show(Me.DockPanel, DockState.Document)
    End Sub

End Class
