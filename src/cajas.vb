' Lists cash sessions from tbl_cajah for a date range in LstDetalle and shows the selected
' session's closing report as a PDF in a WebView2 pane beside the list. Load builds the split
' layout, empties the preview folder and starts WebView2 asynchronously. Each single-row selection
' restarts a 450 ms timer, and its tick generates or reuses a cached PDF and navigates to it.
' _webReady gates every preview, _idPreviewActual skips reloading the session already shown, and
' _cachePdf maps session ids to generated files.
Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

Public Class cajas

    ' === Preview side-by-side: lista a la izquierda, PDF del cierre a la derecha ===
    Private _split As SplitContainer
    Private _webPreview As WebView2
    Private _lblPreview As Label
    Private _timerPreview As Timer
    ''' <summary>
    ''' Becomes True only after the WebView2 core has initialised in Load, so selections made before
    ''' that, or after a failed start, never produce a preview.
    ''' </summary>
    Private _webReady As Boolean = False
    ''' <summary>
    ''' Zero means nothing is shown yet; ids of zero or less are rejected before the comparison, so
    ''' it never matches a real session.
    ''' </summary>
    Private _idPreviewActual As Integer = 0
    ''' <summary>
    ''' A cached path is reused only while the file still exists; otherwise the PDF is regenerated
    ''' and the entry is overwritten.
    ''' </summary>
    Private ReadOnly _cachePdf As New Dictionary(Of Integer, String)
    Private ReadOnly Property CarpetaPreview As String
        Get
            Return Path.Combine(Declaraciones.Ruta, "PreviewCierres")
        End Get
    End Property

    Private Sub CmdNuevo_Click(sender As Object, e As EventArgs)
        caja.ShowDialog()
    End Sub
    Private Sub CmdSalir_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Stopping first makes the timer fire once per burst of selections; moving through five rows
    ''' within 450 ms generates only the last one.
    ''' </summary>
    Private Sub TimerPreview_Tick(sender As Object, e As EventArgs)
        _timerPreview.Stop()
        If Not _webReady OrElse LstDetalle.SelectedItems.Count <> 1 Then Exit Sub
        Dim idCaja As Integer = 0
        ' The first column holds the session id; a non-numeric or non-positive value is ignored.
        If Not Integer.TryParse(LstDetalle.SelectedItems(0).Text, idCaja) OrElse idCaja <= 0 Then Exit Sub
        If idCaja = _idPreviewActual Then Exit Sub
        Try
            Dim rutaPdf As String = Nothing
            If Not _cachePdf.TryGetValue(idCaja, rutaPdf) OrElse Not File.Exists(rutaPdf) Then
                Cursor.Current = Cursors.WaitCursor
                _lblPreview.Text = $"Generando vista previa de la caja {idCaja}…"
                ' Forces the label to repaint before report generation blocks the UI thread.
                _lblPreview.Refresh()
                Dim cc As New CierredeCaja
                rutaPdf = cc.GenerarReporteCierreCaja(idCaja, CarpetaPreview)
                _cachePdf(idCaja) = rutaPdf
                Cursor.Current = Cursors.Default
            End If
            ' If no file came back, _idPreviewActual stays unchanged, so selecting the row again
            ' retries.
            If rutaPdf IsNot Nothing AndAlso File.Exists(rutaPdf) Then
                _webPreview.CoreWebView2.Navigate(New Uri(rutaPdf).AbsoluteUri)
                _idPreviewActual = idCaja
                _lblPreview.Text = $"Vista previa — Caja N° {idCaja}"
            End If
        Catch ex As Exception
            ' Restores the cursor, because the reset inside the Try is skipped when generation
            ' throws.
            Cursor.Current = Cursors.Default
            EventLogHelper.LogError("cajas: error generando preview", ex, $"idCaja={idCaja}")
            _lblPreview.Text = $"No se pudo generar la vista previa de la caja {idCaja}"
        End Try
    End Sub
    ''' <summary>
    ''' Turns all four buttons on or off together, locking the toolbar while a search or export
    ''' runs.
    ''' </summary>
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnPrint.Enabled = Opcion
        btnMail.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Print and mail follow Opcion, but Excel depends only on whether the list has rows.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        btnPrint.Enabled = Opcion
        btnMail.Enabled = Opcion
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else

            btnExcel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Print and mail need exactly one selected row. Stop then Start restarts the 450 ms countdown.
    ''' The timer is Nothing until Load has run.
    ''' </summary>
    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged
        If LstDetalle.SelectedItems.Count = 1 Then
            btnPrint.Enabled = True
            btnMail.Enabled = True
            If _timerPreview IsNot Nothing Then
                _timerPreview.Stop()
                _timerPreview.Start()
            End If
        Else
            btnPrint.Enabled = False
            btnMail.Enabled = False
        End If
    End Sub

    Private Sub CmdSend_Click(sender As Object, e As EventArgs)
        Dim cod As String = caja.HacerPDFreportCaja(LstDetalle.SelectedItems(0).Text)
    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        ' Opens the expense form as a docked document for the first selected session; Carga runs
        ' after Lblid is set and the form is shown.
        Dim nFrm As Gastos = New Gastos
        nFrm.Lblid.Text = LstDetalle.SelectedItems(0).Text
        nFrm.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
        nFrm.Carga()
    End Sub

    Private Sub MnuResumen_Click(sender As Object, e As EventArgs) Handles MnuResumen.Click
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        Invocador.SendResumenes(LstDetalle.SelectedItems(0).Text)
        Invocador.SendResumenesMod(LstDetalle.SelectedItems(0).Text - 1)
        Invocador.sendBajas(CDbl(LstDetalle.SelectedItems(0).Text))
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        caja.ShowDialog()
    End Sub

    ''' <summary>
    ''' consql is a single space, so its trimmed length is 0 and no extra AND clause is appended.
    ''' Dates are sent as yyyy-MM-dd, and rows are ordered by opening time, newest first.
    ''' </summary>
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ActivaTools(False)
        Dim condi As String
        Dim consql As String = " "
        condi = "select id id_caja, Serie, Usuario, concat(Fecha,' ', Horaa) Apertura, FechaHorac, Total, " &
                "Case when estado=0  then 'Aperturada' else 'Finalizada' end Estado  from tbl_cajah where fecha between '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" &
                IIf(Len(consql.Trim) > 0, " AND ", "") & consql & " Order by apertura desc "
        ModListview.ListViewLS(LstDetalle, condi, False, "", 0, -1)
        ActivaTools(True)
        ' After a reload no row is selected, so print and mail are disabled, while Excel is
        ' enabled only if rows came back.
        ActivaToolsP(False)
    End Sub
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim lstV As New xmlClassExport
        Dim pathFile = lstV.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(pathFile)
        ActivaTools(True)
        ' Print and mail return only when exactly one row is still selected.
        ActivaToolsP(LstDetalle.SelectedItems.Count = 1)
    End Sub
    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Dim Ds As New DataSet
        Dim TotalRows As Integer = 0
        ' The printer row is looked up by document type PD, the terminal series and this machine's
        ' name; printing happens only if exactly one row matches and its printer name is not
        ' blank.
        Ds = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL, Driver from tbl_imprinters where td='PD' and serie=" & Lblterminal & " and terminal='" & My.Computer.Name & "'")
        If Ds.Tables(0).Rows.Count = 1 Then
            Eprint.Impresora = Ds.Tables(0).Rows(0).Item(0).ToString
            If Eprint.Impresora.Trim.Length > 0 Then
                Eprint.EImpCajESC(LstDetalle.SelectedItems(0).Text, Eprint.Impresora)
            End If
        End If

        Ds.Dispose()
    End Sub
    Private Sub btnMail_Click(sender As Object, e As EventArgs) Handles btnMail.Click
        Dim cc As New CierredeCaja
        ' Uses the same generator as the preview, but with an empty folder argument.
        cc.GenerarReporteCierreCaja(LstDetalle.SelectedItems(0).Text, "")
    End Sub

    Private Async Sub cajas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ToolStrip.BackColor = Main.DockPanel.BackColor
        TxtDesde.Value = Date.Now().AddDays(-7)
        FormBaccolor(Me)

        Me._split = New SplitContainer() With {.Orientation = Orientation.Vertical, .SplitterWidth = 5, .FixedPanel = FixedPanel.None}
        ' Moves the list from the form into the left panel so the preview can sit on the right.
        Me.Controls.Remove(Me.LstDetalle)
        Me._split.Panel1.Controls.Add(Me.LstDetalle)
        Me.LstDetalle.Dock = DockStyle.Fill
        Me._lblPreview = New Label() With {
            .Dock = DockStyle.Top, .Height = 26, .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = Color.FromArgb(12, 68, 124), .ForeColor = Color.White,
            .Font = New Font("Segoe UI Semibold", 9, FontStyle.Bold),
            .Text = "Vista previa — seleccione una caja"}
        Me._webPreview = New WebView2() With {.Dock = DockStyle.Fill}
        Me._split.Panel2.Controls.Add(Me._webPreview)
        ' The label is added last, so it docks first and takes the top strip, and the WebView2
        ' fills the rest.
        Me._split.Panel2.Controls.Add(Me._lblPreview)
        Me._split.Dock = DockStyle.Fill
        Me.Controls.Add(Me._split)
        ' Brought to the front, the split docks last and fills only the space left by other docked
        ' controls such as the toolbar.
        Me._split.BringToFront()
        Me._timerPreview = New Timer() With {.Interval = 450}
        AddHandler Me._timerPreview.Tick, AddressOf TimerPreview_Tick

        Try
            ' PDFs from earlier runs are deleted because the cache starts empty each time; a file
            ' that cannot be deleted is skipped.
            If Directory.Exists(CarpetaPreview) Then
                For Each fArr In Directory.GetFiles(CarpetaPreview, "*.pdf")
                    Try : File.Delete(fArr) : Catch : End Try
                Next
            Else
                Directory.CreateDirectory(CarpetaPreview)
            End If
        Catch : End Try

        Try
            Dim userData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "RalraLio", "WebView2")
            ' An explicit user-data folder under LocalApplicationData is passed to the
            ' environment.
            Dim env = Await CoreWebView2Environment.CreateAsync(Nothing, userData)
            Await Me._webPreview.EnsureCoreWebView2Async(env)
            If Me._webPreview.CoreWebView2 IsNot Nothing Then
                Me._webPreview.CoreWebView2.Settings.AreDevToolsEnabled = False
                Me._webPreview.CoreWebView2.Settings.IsStatusBarEnabled = False
                Me._webReady = True
            End If
        Catch ex As Exception
            ' On failure _webReady stays False, so the list and toolbar keep working without
            ' previews.
            EventLogHelper.LogError("cajas: WebView2 no disponible para preview", ex, Nothing)
            Me._lblPreview.Text = "Vista previa no disponible (falta WebView2 Runtime)"
        End Try
    End Sub
End Class
