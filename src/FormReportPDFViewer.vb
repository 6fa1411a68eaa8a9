' Shows a PDF in a docked form through an embedded WebView2 control, and falls back to the
' system's default PDF handler when the runtime is missing or fails to start. The shared
' MostrarPDF checks the file, creates the form, stores the path in both Tag and _pdfPath, and
' docks it. The Shown event then starts a one-time asynchronous initialization, which navigates to
' _pdfPath once the control is ready. LoadPdfInWebBrowser navigates at once only when
' _webviewReady is set; otherwise initialization uses the stored path later.
Imports System.IO
Imports System.Net
Imports Microsoft.Web.WebView2.Core
Imports WeifenLuo.WinFormsUI.Docking

Public Class FormReportPDFViewer
    ''' <summary>
    ''' Path of the PDF on display. Initialization, printing and external opening all read it, so it
    ''' must be set before Shown for the first navigation to happen.
    ''' </summary>
    Private _pdfPath As String = String.Empty
    ''' <summary>
    ''' Becomes True only after EnsureCoreWebView2Async succeeds. Navigation and the back, forward
    ''' and print buttons check it first.
    ''' </summary>
    Private _webviewReady As Boolean = False
    ''' <summary>
    ''' Limits each form instance to one initialization attempt, even when that attempt fails.
    ''' </summary>
    Private _initIntentada As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ' ============================================================
    '  Comprobación del runtime instalado de Edge WebView2
    ' ============================================================
    Private Function WebView2RuntimeInstalado() As String
        ' Returns the installed runtime version from HKLM, or an empty string. Any exception, such
        ' as denied registry access, is swallowed and counts as not installed.
        Try
            ' Ruta estándar donde el bootstrapper y el runtime Evergreen lo registran.
            Dim rutasRegistro() As String = {
                "SOFTWARE\Microsoft\EdgeUpdate\Clients\{F3017226-FE2A-4295-8BDF-00C3A9A7E4C5}",
                "SOFTWARE\WOW6432Node\Microsoft\EdgeUpdate\Clients\{F3017226-FE2A-4295-8BDF-00C3A9A7E4C5}"
            }
            ' Checks the native key, then the WOW6432Node view. The first usable version found is
            ' returned.
            For Each ruta As String In rutasRegistro
                Using key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(ruta)
                    If key IsNot Nothing Then
                        Dim version = TryCast(key.GetValue("pv"), String)
                        If Not String.IsNullOrEmpty(version) AndAlso version <> "0.0.0.0" Then
                            Return version
                        End If
                    End If
                End Using
            Next
        Catch
        End Try
        Return ""
    End Function

    Private Sub FormReportPDFViewer_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Called without Await, so the form finishes showing while the runtime starts. Errors
        ' after the runtime check are handled inside the method's own Try.
        InicializarWebViewAsync()
    End Sub

    ' ============================================================
    '  Navegación programática a archivo local
    ' ============================================================
    Public Sub LoadPdfInWebBrowser(pdfFilePath As String)
        ' A missing file is reported, and _pdfPath stays unchanged.
        If Not File.Exists(pdfFilePath) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El archivo PDF no existe.", MessageBoxEffects.MessageType.ErrorType)
            Return
        End If

        ' Stored even before the control is ready, so InicializarWebViewAsync can navigate to it
        ' once initialization completes.
        _pdfPath = pdfFilePath
        If _webviewReady Then
            NavegarA(pdfFilePath)
        End If
    End Sub

    Private Sub NavegarA(pdfFilePath As String)
        Try
            ' Initialization can finish after the form has closed, so a disposed form or control
            ' is ignored here.
            If IsDisposed OrElse WebView Is Nothing OrElse WebView.IsDisposed Then Return
            If WebView.CoreWebView2 Is Nothing Then Return
            Dim uri As New Uri(pdfFilePath)
            ' The fragment is passed to the built-in PDF viewer to request fitting the whole page.
            Dim url As String = uri.AbsoluteUri & "#zoom=page-fit"
            WebView.CoreWebView2.Navigate(url)
        Catch ex As Exception
            EventLogHelper.LogError("FormReportPDFViewer.NavegarA", ex, pdfFilePath)
            MostrarMensajeFallback("No se pudo cargar el PDF en el visor embebido. Abierto en el visor del sistema.", True)
            AbrirExternamente(pdfFilePath)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the WebView and covers the form with a panel holding a message, an install button and
    ''' a help line. The panel is built once and later found by name, so repeat calls only replace
    ''' the message text; the button's visibility is set when the panel is first built.
    ''' </summary>
    Private Sub MostrarMensajeFallback(mensaje As String, Optional incluirBotonInstalar As Boolean = True)
        Try
            If IsDisposed Then Exit Sub
            If WebView IsNot Nothing AndAlso Not WebView.IsDisposed Then
                WebView.Visible = False
            End If

            Dim pnl As Panel = Nothing
            ' Only the form's direct children are searched.
            For Each ctl As Control In Controls
                If TypeOf ctl Is Panel AndAlso ctl.Name = "PnlFallback" Then
                    pnl = DirectCast(ctl, Panel)
                    Exit For
                End If
            Next
            If pnl Is Nothing Then
                pnl = New Panel With {.Name = "PnlFallback", .Dock = DockStyle.Fill, .BackColor = Color.FromArgb(58, 58, 58), .Padding = New Padding(40)}
                Dim lbl As New Label With {.Name = "LblFallback", .Dock = DockStyle.Top, .Height = 160, .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = Color.White, .Font = New Font("Segoe UI", 10.5!, FontStyle.Regular), .AutoEllipsis = False, .UseMnemonic = False}
                pnl.Controls.Add(lbl)

                Dim btn As New Button With {
                    .Name = "BtnInstalarRuntime",
                    .Text = "Instalar WebView2 Runtime",
                    .Font = New Font("Segoe UI Semibold", 10.0!, FontStyle.Bold),
                    .BackColor = Color.FromArgb(33, 73, 117),
                    .ForeColor = Color.White,
                    .FlatStyle = FlatStyle.Flat,
                    .Size = New Size(260, 42),
                    .Cursor = Cursors.Hand
                }
                btn.FlatAppearance.BorderSize = 0
                btn.Visible = incluirBotonInstalar
                ' Centrado manual cuando el panel se redimensiona
                AddHandler pnl.Resize, Sub() btn.Location = New Point((pnl.ClientSize.Width - btn.Width) \ 2, 200)
                ' Centers the button horizontally at a fixed y of 200. The Resize handler above
                ' repeats this once Fill docking sizes the panel. For example, a panel 800 wide
                ' gives x = (800 - 260) \ 2 = 270.
                btn.Location = New Point((pnl.ClientSize.Width - btn.Width) \ 2, 200)
                AddHandler btn.Click, AddressOf InstalarWebView2Runtime_Click
                pnl.Controls.Add(btn)

                Dim lblHelp As New Label With {
                    .Name = "LblFallbackHelp",
                    .Dock = DockStyle.Bottom,
                    .Height = 40,
                    .TextAlign = ContentAlignment.MiddleCenter,
                    .ForeColor = Color.FromArgb(180, 180, 180),
                    .Font = New Font("Segoe UI", 8.5!),
                    .Text = "Tras instalar, cierra y vuelve a abrir el PDF para verlo embebido."
                }
                pnl.Controls.Add(lblHelp)
                Controls.Add(pnl)
                ' Places the panel above the other docked controls so it covers the whole client
                ' area.
                pnl.BringToFront()
            End If

            ' Controls(key) looks the label up by its Name, which was set when the panel was
            ' created.
            Dim msgLabel As Label = DirectCast(pnl.Controls("LblFallback"), Label)
            msgLabel.Text = mensaje
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the runtime bootstrapper to the temp folder, launches it, and reports through the
    ''' main status label. The download runs synchronously on the UI thread, so the form does not
    ''' respond until it ends.
    ''' </summary>
    Private Sub InstalarWebView2Runtime_Click(sender As Object, e As EventArgs)
        Try
            Dim btn As Button = TryCast(sender, Button)
            If btn IsNot Nothing Then
                btn.Enabled = False
                btn.Text = "Descargando..."
            End If

            ' Or-ing the flag adds TLS 1.2 without dropping protocols already enabled. The setting
            ' applies to the whole process.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.ServicePointManager.SecurityProtocol Or System.Net.SecurityProtocolType.Tls12

            ' Uses a fixed file name, so each download overwrites the previous one.
            Dim tempPath As String = Path.Combine(Path.GetTempPath(), "MicrosoftEdgeWebview2Setup.exe")
            Dim url As String = "https://go.microsoft.com/fwlink/p/?LinkId=2124703"

            Using wc As New System.Net.WebClient()
                wc.Headers.Add("User-Agent", "Mozilla/5.0 RalraLio")
                wc.DownloadFile(url, tempPath)
            End Using

            If btn IsNot Nothing Then btn.Text = "Ejecutando instalador..."

            ' With shell execution, the OS launches the installer. Process.Start returns without
            ' waiting for the installation to finish.
            Dim psi As New ProcessStartInfo(tempPath) With {.UseShellExecute = True}
            Process.Start(psi)

            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Instalador de WebView2 lanzado. Sigue las instrucciones y vuelve a abrir el PDF cuando termine.", MessageBoxEffects.MessageType.Success)

            If btn IsNot Nothing Then
                btn.Enabled = True
                btn.Text = "Instalar WebView2 Runtime"
            End If
        Catch ex As Exception
            EventLogHelper.LogError("FormReportPDFViewer.InstalarWebView2Runtime", ex, "")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo descargar/ejecutar el instalador: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the file with whatever application is associated with PDFs. Failures are logged and
    ''' shown instead of thrown.
    ''' </summary>
    Public Sub AbrirExternamente(pdfFilePath As String)
        Try
            Dim psi As New ProcessStartInfo(pdfFilePath) With {.UseShellExecute = True}
            Process.Start(psi)
        Catch ex As Exception
            EventLogHelper.LogError("FormReportPDFViewer.AbrirExternamente", ex, pdfFilePath)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo abrir el PDF: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the file whose path MostrarPDF put in Tag into the chosen folder, keeping its name.
    ''' AllDialogs shows the shell's progress and overwrite prompts, and DoNothing makes a cancel
    ''' silent.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim objFolder As New FolderBrowserDialog()
        Dim filer = Path.GetFileName(CStr(Tag))
        If objFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
            My.Computer.FileSystem.CopyFile(CStr(Tag), objFolder.SelectedPath & "\" & filer, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Archivo guardado: {filer}", MessageBoxEffects.MessageType.Success)
        End If
    End Sub

    Private Sub btnAnterior_Click(sender As Object, e As EventArgs) Handles btnAnterior.Click
        ' CanGoBack is true only after a second navigation inside the control, such as following a
        ' link in the PDF.
        If _webviewReady AndAlso WebView.CoreWebView2 IsNot Nothing AndAlso WebView.CanGoBack Then
            WebView.GoBack()
        End If
    End Sub

    Private Sub btnsiguiente_Click(sender As Object, e As EventArgs) Handles btnsiguiente.Click
        If _webviewReady AndAlso WebView.CoreWebView2 IsNot Nothing AndAlso WebView.CanGoForward Then
            WebView.GoForward()
        End If
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        ' Uses the browser print dialog when the control is ready. If it is not ready or the
        ' dialog throws, the PDF opens externally so it can be printed there.
        If _webviewReady AndAlso WebView.CoreWebView2 IsNot Nothing Then
            Try
                WebView.CoreWebView2.ShowPrintUI(CoreWebView2PrintDialogKind.Browser)
            Catch
                AbrirExternamente(_pdfPath)
            End Try
        Else
            AbrirExternamente(_pdfPath)
        End If
    End Sub

    Private Sub btnEmail_Click(sender As Object, e As EventArgs) Handles btnEmail.Click
        ' Looks up the customer email for the identifier in btnEmail.Tag, escaping it before
        ' concatenation; If turns a Nothing tag into an empty string.
        Dim email As String = Conexion.BuscarDato("SELECT email FROM tbl_clientes WHERE ruc='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(If(CStr(btnEmail.Tag), "")) & "' AND email<>''", 0).ToString
        ' Hands state to EmailPDF through Tag properties: file path, print-button tag, email,
        ' identifier and window title.
        EmailPDF.Tag = Tag
        EmailPDF.ToolStrip.Tag = btnImprimir.Tag
        EmailPDF.dtEmail.Tag = email
        EmailPDF.Label1.Tag = btnEmail.Tag
        EmailPDF.btnEnviar.Tag = Text
        EmailPDF.ShowDialog()
    End Sub

    ''' <summary>
    ''' Checks, in order, for a blank path, a missing file and a zero-length file; each shows a
    ''' message and stops. An error while reading the size skips that check instead of blocking.
    ''' </summary>
    Public Shared Sub MostrarPDF(rutaPdf As String, titulo As String, dock As DockPanel)
        If String.IsNullOrWhiteSpace(rutaPdf) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo generar el PDF. Revisa el log de errores para más detalles.", MessageBoxEffects.MessageType.ErrorType)
            Return
        End If
        If Not File.Exists(rutaPdf) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"El PDF no existe en la ruta esperada:{vbCrLf}{rutaPdf}", MessageBoxEffects.MessageType.ErrorType)
            Return
        End If
        Try
            Dim fi As New FileInfo(rutaPdf)
            If fi.Length = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El PDF se generó vacío (0 bytes). Revisa el log de errores.", MessageBoxEffects.MessageType.ErrorType)
                Return
            End If
        Catch
        End Try

        Try
            Dim frm As New FormReportPDFViewer()
            frm.Text = If(String.IsNullOrWhiteSpace(titulo), "Visor de documentos y reportes", titulo)
            ' Tag feeds the save button. The field is set directly, not through
            ' LoadPdfInWebBrowser, because the control is not ready yet and Shown will navigate.
            frm.Tag = rutaPdf
            frm._pdfPath = rutaPdf
            frm.Show(dock, DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("FormReportPDFViewer.MostrarPDF", ex, rutaPdf)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo abrir el visor PDF: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Steps run in this order: guard, runtime detection, user data folder, environment creation,
    ''' control setup, settings, ready flag, navigation.
    ''' </summary>
    Private Async Function InicializarWebViewAsync() As Task
        If _initIntentada Then Return
        _initIntentada = True

        Dim runtimeVersion As String = WebView2RuntimeInstalado()
        If String.IsNullOrEmpty(runtimeVersion) Then
            MostrarMensajeFallback("WebView2 Runtime no está instalado. El PDF se abrió en el visor predeterminado del sistema.")
            If Not String.IsNullOrWhiteSpace(_pdfPath) AndAlso File.Exists(_pdfPath) Then
                AbrirExternamente(_pdfPath)
            End If
            Return
        End If

        Try
            Dim localAppData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            ' An explicit per-user folder under LocalApplicationData gives the browser a writable
            ' place for its data.
            Dim userDataFolder = Path.Combine(localAppData, "RalraLio", "WebView2")
            If Not Directory.Exists(userDataFolder) Then Directory.CreateDirectory(userDataFolder)

            ' Nothing as the browser folder selects the installed runtime; Nothing as options
            ' keeps the defaults.
            Dim env As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(Nothing, userDataFolder, Nothing)
            ' The form may close during either Await; returning leaves _webviewReady False.
            If IsDisposed OrElse WebView Is Nothing OrElse WebView.IsDisposed Then Return
            Await WebView.EnsureCoreWebView2Async(env)
            If IsDisposed OrElse WebView Is Nothing OrElse WebView.IsDisposed Then Return

            If WebView.CoreWebView2 IsNot Nothing Then
                ' Turns off developer tools and the status bar, and keeps the default context
                ' menu.
                WebView.CoreWebView2.Settings.AreDevToolsEnabled = False
                WebView.CoreWebView2.Settings.AreDefaultContextMenusEnabled = True
                WebView.CoreWebView2.Settings.IsStatusBarEnabled = False
            End If

            ' Set before navigating so the toolbar buttons work as soon as the PDF loads.
            _webviewReady = True
            If Not String.IsNullOrWhiteSpace(_pdfPath) Then
                NavegarA(_pdfPath)
            End If

        Catch errSec As Exception
            EventLogHelper.LogError("FormReportPDFViewer.InicializarWebViewAsync", errSec, _pdfPath)
            ' The message shows the detected version, the exception type and message, and any
            ' inner message. The install button stays hidden because the runtime is already
            ' present.
            Dim detalle As String = $"Runtime detectado: {runtimeVersion}" & vbCrLf & $"{errSec.GetType().Name}: {errSec.Message}"
            If errSec.InnerException IsNot Nothing Then detalle &= vbCrLf & $"Inner: {errSec.InnerException.Message}"
            ' incluirBotonInstalar = False: el runtime ya está instalado, el error es otro problema
            MostrarMensajeFallback("No se pudo inicializar el visor embebido. PDF abierto externamente." & vbCrLf & vbCrLf & detalle, False)
            ' Opens externally only if the stored path still points to an existing file.
            If Not String.IsNullOrWhiteSpace(_pdfPath) AndAlso File.Exists(_pdfPath) Then
                AbrirExternamente(_pdfPath)
            End If
        End Try
    End Function


End Class
