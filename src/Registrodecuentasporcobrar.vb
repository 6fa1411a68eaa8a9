' Lists accounts receivable from a database view in LstDetalle, filtered by series, document
' number, customer text and a cut-off date, using one of five query modes chosen in dtModo. Cobrar
' builds the SQL, loads the grid, sums the balance column and passes that total to
' PintarResumenPanel, which draws a KPI dashboard for manager access. Selecting a row on MouseUp
' enables the context menu. Its actions (quick payment, account form, PDF statement, unlock) read
' the selected row's columns by fixed position, so they depend on the active mode's column layout.
' btnSend builds a statement PDF for each customer with a positive balance and an email address,
' then mails it through EmailElectronico.
Imports System.IO
Imports System.Net.Mail
Imports RalraLio.modListview
Imports RalraLio.BDTools
Imports System.Text


Public Class Registrodecuentasporcobrar

    ''' <summary>
    ''' Cobrar and btnExcel turn these four toolbar buttons off while they work and back on when
    ''' they finish.
    ''' </summary>
    Private Sub ActivaTools(Opcion As Boolean)
        btnPdfExportar.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btnSend.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Enables or disables the row-dependent menu items together with send and PDF. Excel ignores
    ''' Opcion and follows whether the grid has rows, so after a search that returns rows it stays
    ''' enabled even though this is called with False.
    ''' </summary>
    Private Sub ActivaToolsP(Opcion As Boolean)
        mnucuenta.Enabled = Opcion
        mnuRapido.Enabled = Opcion
        mnuVerPDF.Enabled = Opcion
        mnuDesbloquea.Enabled = Opcion
        btnSend.Enabled = Opcion
        btnPdfExportar.Enabled = Opcion
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Runs only when a row is selected: it switches every context menu item off first, then
    ''' re-enables the ones that apply to that row.
    ''' </summary>
    Private Sub MouseEvento()

        DesactivaMenuEmergente()
        PediFact()
    End Sub

    ''' <summary>
    ''' SelectedItems(0) needs a selection, which MouseUp guarantees. Unlock is offered only when
    ''' subitem 14 exists and equals "9"; the count check prevents an index error in layouts with
    ''' fewer columns, such as the per-customer summary.
    ''' </summary>
    Private Sub PediFact()
        mnucuenta.Enabled = True
        mnuVerPDF.Enabled = True
        mnuRapido.Enabled = True
        If LstDetalle.SelectedItems(0).SubItems.Count > 14 AndAlso LstDetalle.SelectedItems(0).SubItems(14).Text = "9" Then
            mnuDesbloquea.Enabled = True
        Else
            mnuDesbloquea.Enabled = False
        End If
        btnSend.Enabled = True
        btnPdfExportar.Enabled = True
    End Sub
    ''' <summary>
    ''' Men1 is late-bound, so the Enabled property is resolved at run time on each menu item.
    ''' </summary>
    Private Sub DesactivaMenuEmergente()
        For Each Men1 In mnuCobrar.MenuItems
            Men1.enabled = False
        Next

    End Sub
    ''' <summary>
    ''' When status column 3 reads "Finalizado", every Pedido control is disabled so the order opens
    ''' read-only. Column 0 and subitem 1 supply the two integer keys passed to CargaDocumento.
    ''' </summary>
    Public Sub EditarPedido()
        If LstDetalle.SelectedItems(0).SubItems(3).Text = "Finalizado" Then
            For Each ctrl In Pedido.Controls
                ctrl.enabled = False
            Next
        End If
        Pedido.CargaDocumento(CInt(LstDetalle.SelectedItems(0).Text), CInt(LstDetalle.SelectedItems(0).SubItems(1).Text))
        Pedido.ShowDialog()
    End Sub

    ''' <summary>
    ''' Doubles backslashes and single quotes so user text can sit inside a quoted SQL literal. For
    ''' example, O'Brien becomes O''Brien.
    ''' </summary>
    Private Function EscaparSql(Valor As String) As String
        Return Valor.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub Cobrar()
        ActivaTools(False)
        ' Where starts as one space, so Where.Trim stays empty until the first condition is added.
        ' Each later condition is prefixed with " AND" only when a condition already exists.
        Dim Where As String = " ", Campos As String = ""
        ' Series are entered comma-separated. After escaping, each comma becomes ',' so
        ' "F001,F002" turns into serie in('F001','F002'). Document numbers follow the same rule.
        If TxtIdSerie.Text.Length > 0 Then
            Where &= IIf(Len(Where.Trim) > 0, " AND", "") & "  serie in('" & EscaparSql(TxtIdSerie.Text).Replace(",", "','") & "')"
        End If
        If TxtIdDocumento.Text.Length > 0 Then
            Where &= IIf(Len(Where.Trim) > 0, " AND", "") & "  documento in('" & EscaparSql(TxtIdDocumento.Text).Replace(",", "','") & "')"
        End If
        ' The customer text is matched as a substring against both the legal name and the
        ' commercial name.
        If TxtCliente.Text.Trim.Length > 0 Then
            Where &= IIf(Len(Where.Trim) > 0, " AND", "") & "  (RazonSocial like '%" & EscaparSql(TxtCliente.Text) & "%' or comercial like '%" & EscaparSql(TxtCliente.Text) & "%')"
        End If
        LblTotal.Text = ""

        ' Balance column used for modes 0–2. Modes 3 and 4 override it, and any mode's value is
        ' used only if no header name matches below.
        Dim columnaSaldo As Integer = 11
        ' Mode 0 shows nonzero balances due up to the cut-off date, with filters. Mode 1 shows
        ' every nonzero balance and ignores the date and filters. Mode 2 is like mode 0 but
        ' includes zero balances. Mode 3 is the per-customer view. Mode 4 calls a procedure with
        ' the date. Any other index leaves Campos empty.
        If dtModo.SelectedIndex = 0 Then
            ' The date is parsed from TxtHasta.Text and rewritten as yyyy-MM-dd, so the literal
            ' does not depend on culture. Where already begins with a space, so " AND " is added
            ' only when filters exist.
            Campos = "select * from vw_cuentasxcobrar where cast(vence as date) <= '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" & IIf(Len(Where.Trim) > 0, " AND ", "") & Where & " and saldo<>0 Order by vence desc,tipdoc,serie,documento "
        ElseIf dtModo.SelectedIndex = 1 Then
            Campos = "select * from vw_cuentasxcobrar where saldo<>0 Order by vence desc,tipdoc,serie,documento "
        ElseIf dtModo.SelectedIndex = 2 Then
            Campos = "select * from vw_cuentasxcobrar where cast(vence as date) <= '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" & IIf(Len(Where.Trim) > 0, " AND ", "") & Where & " Order by vence desc ,tipdoc,serie,documento "
        ElseIf dtModo.SelectedIndex = 3 Then
            Campos = "SELECT * FROM vw_cuentasxcobrarcliente ORDER BY RazonSocial"
            columnaSaldo = 5
        ElseIf dtModo.SelectedIndex = 4 Then
            Campos = $"CALL sp_xcobrar_afecha('{Format(CDate(TxtHasta.Text), "yyyy-MM-dd")}')"
            columnaSaldo = 10
        End If
        ' The Tag keeps the last executed query text.
        btnBuscar.Tag = Campos
        ListViewLS(LstDetalle, Campos, False, "", 0, -1)

        ' Resumen por cliente tiene layout compacto (sin fechas) → índice 5 único.
        Dim colSaldo As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "saldo", "Saldo", "TotalSaldo", "Pendiente")
        ' A header matching one of the four names wins; the per-mode index is the fallback only
        ' when the lookup returns a negative value.
        If colSaldo < 0 Then colSaldo = columnaSaldo
        Dim cantidad As Integer = 0
        Dim omitidos As Integer = 0
        ' cantidad and omitidos start at zero, go to SumarColumnaLst, and are then passed on to
        ' MostrarResumen.
        Dim suma As Double = ResumenHelper.SumarColumnaLst(LstDetalle, colSaldo, cantidad, omitidos)
        ' Thousands separators and two decimals, e.g. 12345.6 is shown as 12,345.60.
        LblTotal.Text = Format(suma, "#,##0.00")
        PintarResumenPanel(suma, colSaldo)

        ' The status title includes the header of the column actually summed, so the user can see
        ' which column produced the total.
        Dim titulo As String = $"Por cobrar (col '{LstDetalle.Columns(colSaldo).Text}')"
        ResumenHelper.MostrarResumen(Main.LblMensaje, cantidad, suma, omitidos, titulo)

        ' Toolbar back on, then the row-dependent actions off, because the reload leaves nothing
        ' selected.
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub PintarResumenPanel(totalSaldo As Double, colSaldo As Integer)
        ' Panel de resumen
        If Not Edocument.AcesoGerente Then
            ' Without manager access, the panel is rebuilt with only the label and the total that
            ' Cobrar already wrote.
            Panel1.Controls.Clear()
            Panel1.Controls.Add(Label10)
            Panel1.Controls.Add(LblTotal)
            Label10.Visible = True
            LblTotal.Visible = True
            Return
        End If

        Try
            Dim nDoc = LstDetalle.Items.Count
            ' With no rows, the same minimal layout shows 0.00. Returning here also avoids
            ' dividing by nDoc at the average below.
            If nDoc = 0 Then
                Panel1.Controls.Clear()
                Panel1.Controls.Add(Label10)
                Panel1.Controls.Add(LblTotal)
                Label10.Visible = True
                LblTotal.Visible = True
                LblTotal.Text = "0.00"
                Return
            End If

            ' Optional columns are located by header name. A negative index means the column is
            ' absent, and the matching grouping is skipped for every row.
            Dim colVence As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "vence", "Vence", "FechaVence")
            Dim colTd As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "tipdoc", "TipDoc", "TD")
            Dim colCliente As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "razonsocial", "RazonSocial", "Cliente")

            ' Date.Today is midnight, so a document due today counts as "por vencer"; only
            ' strictly earlier dates are overdue.
            Dim hoy = Date.Today
            Dim totalVencido As Double = 0, totalPorVencer As Double = 0
            Dim nVenc As Integer = 0, nPorVencer As Integer = 0

            ' Agrupación por columna de tipo doc y por cliente.
            Dim porTd As New System.Collections.Generic.Dictionary(Of String, Double)
            Dim cnTd As New System.Collections.Generic.Dictionary(Of String, Integer)
            Dim porCliente As New System.Collections.Generic.Dictionary(Of String, Double)

            For Each it As ListViewItem In LstDetalle.Items
                ' saldo
                Dim imp As Double = 0
                ' A missing or unparseable balance leaves imp at 0. The row still counts in the
                ' due-date and group tallies, but adds no amount.
                If colSaldo < it.SubItems.Count Then ResumenHelper.TryParseImporte(it.SubItems(colSaldo).Text, imp)

                ' vencimiento
                If colVence >= 0 AndAlso colVence < it.SubItems.Count Then
                    Dim vf As Date
                    ' Rows whose due date does not parse go into neither total, so nVenc +
                    ' nPorVencer can be smaller than nDoc.
                    If Date.TryParse(it.SubItems(colVence).Text, vf) Then
                        If vf < hoy Then
                            totalVencido += imp
                            nVenc += 1
                        Else
                            totalPorVencer += imp
                            nPorVencer += 1
                        End If
                    End If
                End If

                ' tipo de doc
                If colTd >= 0 AndAlso colTd < it.SubItems.Count Then
                    Dim td = it.SubItems(colTd).Text.Trim
                    If td.Length > 0 Then
                        ' Both statements after Then belong to the single-line If, so a new key is
                        ' created in both dictionaries at once and they always share keys.
                        If Not porTd.ContainsKey(td) Then porTd(td) = 0 : cnTd(td) = 0
                        porTd(td) += imp : cnTd(td) += 1
                    End If
                End If

                ' cliente
                If colCliente >= 0 AndAlso colCliente < it.SubItems.Count Then
                    Dim c = it.SubItems(colCliente).Text.Trim
                    If c.Length > 0 Then
                        If Not porCliente.ContainsKey(c) Then porCliente(c) = 0
                        porCliente(c) += imp
                    End If
                End If
            Next

            ' The average uses totalSaldo from Cobrar, not a sum recomputed here. For example, 3
            ' documents totalling 900 give 300.
            Dim ticketPromedio = totalSaldo / nDoc

            ' Construir secciones del panel
            Dim secciones As New List(Of ResumenHelper.Seccion)

            ' Encabezado: total + #comprobantes + promedio
            secciones.Add(New ResumenHelper.Seccion With {
                .Titulo = "Resumen", .Icono = "📊",
                .Items = New List(Of ResumenHelper.KpiItem) From {
                    New ResumenHelper.KpiItem With {.Etiqueta = "Documentos", .Valor = $"{nDoc:N0}"},
                    New ResumenHelper.KpiItem With {.Etiqueta = "Total saldo S/", .Valor = ResumenHelper.FormatoCompacto(totalSaldo), .Bold = True},
                    New ResumenHelper.KpiItem With {.Etiqueta = "Promedio S/", .Valor = ResumenHelper.FormatoCompacto(ticketPromedio)}
                }
            })

            ' Por vencimiento (vencido vs por vencer)
            If nVenc + nPorVencer > 0 Then
                ' Added only when at least one row had a parseable due date.
                secciones.Add(New ResumenHelper.Seccion With {
                    .Titulo = "Vencimiento", .Icono = "📅",
                    .Items = New List(Of ResumenHelper.KpiItem) From {
                        New ResumenHelper.KpiItem With {
                            .Etiqueta = $"Vencidos ({nVenc})", .Valor = "S/ " & ResumenHelper.FormatoCompacto(totalVencido),
                            .Color = ResumenHelper.ColorRojo, .Bold = True},
                        New ResumenHelper.KpiItem With {
                            .Etiqueta = $"Por vencer ({nPorVencer})", .Valor = "S/ " & ResumenHelper.FormatoCompacto(totalPorVencer),
                            .Color = ResumenHelper.ColorVerde}
                    }
                })
            End If

            ' Por tipo de documento (si la columna existe)
            If porTd.Count > 0 Then
                Dim secTd As New ResumenHelper.Seccion With {.Titulo = "Por tipo de doc", .Icono = "📄"}
                ' Types are ordered by amount, largest first, and each label carries its document
                ' count, e.g. "01 (4)".
                For Each kv In porTd.OrderByDescending(Function(x) x.Value)
                    secTd.Items.Add(New ResumenHelper.KpiItem With {
                        .Etiqueta = $"{kv.Key} ({cnTd(kv.Key)})", .Valor = "S/ " & ResumenHelper.FormatoCompacto(kv.Value)})
                Next
                secciones.Add(secTd)
            End If

            ' Top clientes (útil para vista "por cliente")
            If porCliente.Count > 0 Then
                Dim secCli As New ResumenHelper.Seccion With {.Titulo = "Top clientes", .Icono = "🏆"}
                ' Shows the three customers with the largest balances. Names longer than 24
                ' characters are cut to 24 followed by an ellipsis.
                For Each kv In porCliente.OrderByDescending(Function(x) x.Value).Take(3)
                    Dim etiq As String = If(kv.Key.Length > 24, kv.Key.Substring(0, 24) & "…", kv.Key)
                    secCli.Items.Add(New ResumenHelper.KpiItem With {.Etiqueta = etiq, .Valor = "S/ " & ResumenHelper.FormatoCompacto(kv.Value)})
                Next
                secciones.Add(secCli)
            End If

            ' Sections are drawn in insertion order: summary, due dates, document type, top
            ' customers.
            ResumenHelper.PintarDashboard(Panel1, secciones)
        Catch ex As Exception
            ' Any failure is logged and swallowed, and the panel keeps whatever it showed before.
            EventLogHelper.LogError("Registrodecuentasporcobrar.PintarResumenPanel", ex, Nothing)
        End Try
    End Sub

    Private Sub Registrodecuentasporcobrar_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dispose()
    End Sub

    Private Sub Registrodecuentasporcobrar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Pressing Enter reruns the search with the current filters.
        If e.KeyCode = Keys.Enter Then
            btnBuscar_Click(sender, e)
        End If
    End Sub

    Private Sub Registrodecuentasporcobrar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        ' Mode 0 is selected before any search, and the context menu stays off until a row is
        ' picked.
        dtModo.SelectedIndex = 0
        HtmlString.FormBaccolor(Me)
        DesactivaMenuEmergente()
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        PagoRapido()
    End Sub
    ''' <summary>
    ''' Allowed only in mode 0 because it reads that layout by position. Subitem 5 is the customer
    ''' id, 6 the name, 1 the series, 2 the number, 11 the balance, and the item text is the type
    ''' code.
    ''' </summary>
    Private Sub PagoRapido()
        If dtModo.SelectedIndex = 0 Then
            CobranzaRapida.LblCliente.Tag = LstDetalle.SelectedItems(0).SubItems(5).Text
            CobranzaRapida.LblCliente.Text = LstDetalle.SelectedItems(0).SubItems(6).Text
            CobranzaRapida.LblSerie.Text = LstDetalle.SelectedItems(0).SubItems(1).Text
            CobranzaRapida.LblNumero.Text = LstDetalle.SelectedItems(0).SubItems(2).Text
            CobranzaRapida.LblLiquidacion.Text = LstDetalle.SelectedItems(0).SubItems(11).Text
            ' The payment amount is prefilled with the full outstanding balance.
            CobranzaRapida.TxtAbono.Text = LstDetalle.SelectedItems(0).SubItems(11).Text
            CobranzaRapida.LblTipo.Tag = LstDetalle.SelectedItems(0).Text
            ' Only these four codes set a type label; any other code leaves the label text
            ' unchanged.
            Select Case LstDetalle.SelectedItems(0).Text
                Case "01" : CobranzaRapida.LblTipo.Text = "FACTURA ELECTRÓNICA"
                Case "03" : CobranzaRapida.LblTipo.Text = "BOLETA DE VENTA ELECTRÓNICA"
                Case "07" : CobranzaRapida.LblTipo.Text = "BOLETA DE CRÉDITO ELECTRÓNICA"
                Case "08" : CobranzaRapida.LblTipo.Text = "BOLETA DE DÉBITO ELECTRÓNICA"
            End Select

            CobranzaRapida.ShowDialog()
        Else
            MsgBox("Debe estar en consulta de pendientes para utilizar esta herramienta", vbOKOnly + vbInformation, "Mensaje")
        End If
    End Sub
    ''' <summary>
    ''' Empties the grid whatever the value of Opcion.
    ''' </summary>
    Private Sub DeshabilitaBotones(Opcion As Boolean)
        btnBuscar.Enabled = Opcion
        btnPdfExportar.Enabled = Opcion
        btnSend.Enabled = Opcion
        mnuDesbloquea.Enabled = Opcion
        LstDetalle.Items.Clear()
    End Sub

    Public Sub NuevoPago()
        ' Each call opens a new docked payment form.
        Dim Frm As New Cuentasxcobrar
        Frm.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub
    Public Sub ActualizaPedido(Lst As ListView)

        Dim Dt As New DataSet
        ' The order is looked up by terminal (item text) and sale id (subitem 1), both inserted
        ' into the SQL unquoted.
        Dt = BDTools.CargaDS("select Compromisos, Estado from tbl_pedidoh WHERE id_terminal=" & Lst.SelectedItems(0).Text & " AND id_venta=" & Lst.SelectedItems(0).SubItems(1).Text & "")
        ' Status columns 3 and 15 are updated only when exactly one order row comes back.
        If Dt.Tables(0).Rows.Count = 1 Then
            Lst.SelectedItems(0).SubItems(3).Text = Dt.Tables(0).Rows(0).Item(0).ToString
            Lst.SelectedItems(0).SubItems(15).Text = Dt.Tables(0).Rows(0).Item(1).ToString
        End If
        Dt.Dispose()
    End Sub

    Private Sub LstDetalle_LostFocus(sender As Object, e As EventArgs) Handles LstDetalle.LostFocus
        DesactivaMenuEmergente()
    End Sub

    ''' <summary>
    ''' The context menu is refreshed only when a row is selected.
    ''' </summary>
    Private Sub LstDetalle_MouseUp(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseUp
        If LstDetalle.SelectedItems.Count > 0 Then
            MouseEvento()
        End If
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Cobrar()
    End Sub
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim exportador As New xmlClassExport()
        ' Writes the grid to an XML spreadsheet file, then opens that file.
        Dim archivoXML As String = exportador.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(archivoXML)
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub btnAbono_Click(sender As Object, e As EventArgs) Handles btnAbono.Click
        NuevoPago()
    End Sub

    Private Sub mnucuenta_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnucuenta.MenuItemActivated
        Dim Cliente As String = LstDetalle.SelectedItems(0).SubItems(5).Text

        ' In the per-customer summary mode the customer is read from the first column; otherwise it
        ' is read from position 5. PDF() follows the same rule.
        If dtModo.SelectedIndex = 3 Then
            Cliente = LstDetalle.SelectedItems(0).Text
        End If
        ' The account form opens with the customer fixed and its field locked.
        Dim frm As New Cuentasxcobrar
        frm.TxtClie.Text = Cliente
        frm.TxtClie.Enabled = False

        frm.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    Private Sub btnPdfExportar_Click(sender As Object, e As EventArgs) Handles btnPdfExportar.Click
        PDF()
    End Sub

    Private Sub PDF()
        Try
            Dim path As String = ""
            ' The temp folder is emptied and recreated on every run, so it holds only the
            ' statement about to be built.
            path = My.Application.Info.DirectoryPath & "\temp"
            Dim existeCarpeta As Boolean = System.IO.Directory.Exists(path)

            If existeCarpeta = True Then
                My.Computer.FileSystem.DeleteDirectory(path, FileIO.DeleteDirectoryOption.DeleteAllContents)
                My.Computer.FileSystem.CreateDirectory(path)
            End If

            existeCarpeta = System.IO.Directory.Exists(path)
            If existeCarpeta = False Then
                My.Computer.FileSystem.CreateDirectory(path)
            End If
            Dim archivo As String = ""

            If dtModo.SelectedIndex = 3 Then
                ' The cut-off date comes from TxtHasta. The customer id comes from column 0 in
                ' mode 3 and from subitem 5 otherwise, the same rule mnucuenta uses.
                archivo = PDFInvocador.PdfEstadoCuenta(Format(TxtHasta.Value, "yyyy-MM-dd"), LstDetalle.SelectedItems(0).Text, path)
            Else
                archivo = PDFInvocador.PdfEstadoCuenta(Format(TxtHasta.Value, "yyyy-MM-dd"), LstDetalle.SelectedItems(0).SubItems(5).Text, path)
            End If

            ' The viewer opens only if the returned path exists; otherwise nothing is shown.
            If File.Exists(archivo) Then
                Dim clienteMostrar = If(dtModo.SelectedIndex = 3, LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(5).Text)
                FormReportPDFViewer.MostrarPDF(archivo, $"Estado de cuenta {clienteMostrar}", DockPanel)
            End If
        Catch ex As Exception
            ' Any error is reported in a message box and not rethrown.
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub mnuVerPDF_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuVerPDF.MenuItemActivated
        PDF()
    End Sub
    Private Sub mnuRapido_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuRapido.MenuItemActivated
        PagoRapido()
    End Sub

    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        ActivaTools(False)
        ' DoEvents lets the disabled buttons repaint before the long send loop starts.
        My.Application.DoEvents()
        Dim Dt As New DataSet

        ' Returns one row per customer (grouped by ruc) that has a positive balance and a
        ' non-empty email. ruc is both the join key and the id passed to the PDF builder.
        Dt = BDTools.CargaDS("SELECT ruc, email, razonsocial FROM (vw_cuentasxcobrar d INNER join tbl_clientes c ON d.id_cliente=ruc) WHERE saldo>0 AND email<>'' GROUP BY ruc ORDER BY ruc")
        If Dt.Tables(0).Rows.Count > 0 Then
            For Each row In Dt.Tables(0).Rows
                Dim dt2 As New DataSet
                Dim path As String = ""
                My.Application.DoEvents()
                path = My.Application.Info.DirectoryPath & "\temp\"
                If Not Directory.Exists(path) Then
                    Directory.CreateDirectory(path)
                End If

                ' Uses a fixed far-future cut-off instead of TxtHasta.
                Dim archivo As String = PDFInvocador.PdfEstadoCuenta(Format(CDate("2100-12-31"), "yyyy-MM-dd"), row("ruc").ToString, path)
                ' An empty path means no PDF was produced, and that customer is skipped.
                If archivo.Trim.Length > 0 Then
                    ' Column 1 is the email, following the select order.
                    Dim correo As String = row(1).ToString
                    ' The folder is deleted only after a successful send. The check at the top of
                    ' the next iteration recreates it.
                    If EmailElectronico("Estado de cuenta " & row("razonsocial").ToString, path, row("razonsocial").ToString, correo) Then
                        System.IO.Directory.Delete(path, True)
                    End If
                End If
            Next
        End If
        Dt.Dispose()
        ActivaTools(True)
        MsgBox("Se finalizó el envío de comprobantes pendientes de cobro")
    End Sub

    ''' <summary>
    ''' Returns True only if the message is sent. Any exception is shown in a message box and
    ''' returns False.
    ''' </summary>
    Private Function EmailElectronico(Prefixdoc As String, PathDocumentos As String, Cliente As String, DestinoMail As String) As Boolean
        Dim namefile As String = ""

        Try
            Using message As New Net.Mail.MailMessage
            message.SubjectEncoding = System.Text.Encoding.UTF8
            message.IsBodyHtml = True
            Dim remitente As String = "facturas@emisor.example"
            Dim NombreComercial = BuscarDato("select nombre from tbl_empresa", 0)

            If DestinoMail.Length > 0 Then
                ' A comma-separated destination is split and blank entries are skipped. The EMISOR
                ' address is then added to the To list as well.
                If InStr(DestinoMail, ",") <> 0 Then

                    Dim lst() As String = DestinoMail.Split(",")
                    For Each correo In lst
                        If correo.Trim.Length > 0 Then
                            message.To.Add(correo)
                        End If

                    Next
                Else
                    message.To.Add(DestinoMail)
                End If
                Dim copia As String = BuscarDato("select email from tbl_email where tipo='EMISOR'", 0)
                message.To.Add(copia)
            Else
                ' With no destination, the mail goes only to the EMISOR address.
                Dim email As String = BuscarDato("select email from tbl_email where tipo='EMISOR'", 0)
                message.To.Add(email)
            End If
            ' Every file under PathDocumentos, including subfolders, is enumerated. Only .pdf and
            ' .xml files are attached, with their MIME types, but each file is deleted right after
            ' it is checked.
            For Each foundFile As String In My.Computer.FileSystem.GetFiles(
                        PathDocumentos, FileIO.SearchOption.SearchAllSubDirectories, "*.*")

                namefile = Path.GetFileName(foundFile)
                Dim extension As String = Path.GetExtension(namefile)
                If extension = ".pdf" Then
                    message.Attachments.Add(New Net.Mail.Attachment(GetStreamFile(foundFile), Path.GetFileName(foundFile), "application/pdf"))
                End If
                If extension = ".xml" Then
                    message.Attachments.Add(New Net.Mail.Attachment(GetStreamFile(foundFile), Path.GetFileName(foundFile), "text/xml"))
                End If
                My.Computer.FileSystem.DeleteFile(foundFile)
            Next foundFile
            ' The sender display name is a fixed prefix followed by the subject text.
            message.From = New Net.Mail.MailAddress(remitente, "NANO Invoice - " & Prefixdoc, System.Text.Encoding.UTF8)

            message.Subject = Prefixdoc
            ' The HTML body is built from the customer, the company name read above and
            ' NombreSucursal.
            Dim ms = HtmlString.HtmlStr(Cliente, NombreComercial, NombreSucursal)
            message.Body = ms
            message.BodyEncoding = System.Text.Encoding.UTF8
            message.IsBodyHtml = True

            ' Host, SSL and credentials come from shared settings, while the port is fixed at 587.
            ' The Using blocks dispose the client and the message after sending.
            Using smtp As New SmtpClient
                smtp.Host = HostEmail
                smtp.Port = 587
                smtp.EnableSsl = SslEmail

                smtp.Credentials = New Net.NetworkCredential(UserEmail, PassEmail)
                smtp.Send(message)
            End Using
            End Using

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    Private Sub LstDetalle_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles LstDetalle.ColumnClick
        ' Sorts the grid by the clicked column.
        SortMyListView(LstDetalle, e.Column, False, True, False)
    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub


    Private Sub mnuDesbloquea_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuDesbloquea.MenuItemActivated
        ' The unlock dialog receives the customer id from subitem 5 through its Tag.
        liberarclientebloqueado.Tag = LstDetalle.SelectedItems(0).SubItems(5).Text
        liberarclientebloqueado.ShowDialog()
    End Sub
End Class
