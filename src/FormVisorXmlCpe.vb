' Shows a tax document's signed XML and its response (CDR) in a dockable window with one tab for
' each, colour-highlighted in a WebView2 or shown as plain text when the runtime is missing.
' Mostrar reads the latest monitor row for the document, loads each XML from whichever source has
' it, and pre-renders both tabs' HTML into fields before showing the form. The Shown event then
' starts the browser setup once. Until the browser is ready, tab switches keep the chosen tab's
' HTML in a buffer, and the setup renders the current tab when it finishes. Saving writes the raw,
' unformatted text of the visible tab.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Imports Microsoft.Win32
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' Visor del XML firmado y del CDR de un comprobante, con dos pestañas y
''' colorización tipo VS Code en un WebView2.
'''
''' Las pestañas XML y CDR son mutuamente excluyentes: el botón de la pestaña
''' visible queda marcado.
''' </summary>
Partial Public Class FormVisorXmlCpe
    Inherits DockContent

    ' Estado de la pestaña actualmente visible.
    Private Enum Pane
        Xml
        Cdr
    End Enum

    ' Cache del modelo (se llena una sola vez al abrir el form)
    Private _htmlXml As String = ""
    ''' <summary>
    ''' Finished HTML pages for each tab, filled once by Mostrar; when a document is missing, the
    ''' page holds an info message instead of XML.
    ''' </summary>
    Private _htmlCdr As String = ""
    ''' <summary>
    ''' Raw text exactly as read, used by the save button and by the plain-text fallback; an empty
    ''' string means that tab has nothing to save.
    ''' </summary>
    Private _rawXml As String = ""
    Private _rawCdr As String = ""
    Private _nombreArchivo As String = ""
    Private _tieneXml As Boolean = False
    Private _tieneCdr As Boolean = False

    ''' <summary>
    ''' _paneInicial is set by Mostrar before the form exists on screen and is copied into
    ''' _paneActual on Shown; after that, only _paneActual changes.
    ''' </summary>
    Private _paneActual As Pane = Pane.Xml
    Private _paneInicial As Pane = Pane.Xml

    ' WebView2 se inicializa asincronicamente; buffer hasta que este listo.
    Private _pendingHtml As String = ""
    Private _webviewReady As Boolean = False
    ''' <summary>
    ''' Guards InicializarWebViewAsync so the runtime check and browser setup run at most once for
    ''' each form instance.
    ''' </summary>
    Private _initIntentada As Boolean = False
    ' Sin el runtime de WebView2 el XML se muestra como texto plano aquí.
    Private _txtPlano As TextBox

    ' =========================================================================
    ' API publica
    ' =========================================================================
    Public Shared Sub Mostrar(ByVal tipDoc As String, ByVal serie As String, ByVal documento As String, ByVal dock As DockPanel)
        ' Any exception in lookup, rendering or showing is logged with the tipo-serie-numero key
        ' and reported in the status label, so the caller never sees it.
        Try
            ' 1. Pedirle todo a la BD en una sola consulta
            Dim rutaXml As String = ""
            Dim rutaCdr As String = ""
            Dim cdrB64 As String = ""
            Dim nombreArchivo As String = ""
            Dim rucEmisor As String = ""

            ' ORDER BY id DESC LIMIT 1 takes the newest monitor row when the same document was
            ' recorded more than once; IFNULL turns every missing column into an empty string, so
            ' the fields below are never DBNull.
            Dim dsMon As DataSet = BDTools.CargaDS(
                "SELECT IFNULL(ruta_archivo_xml,'') rx, IFNULL(ruta_cdr_xml,'') rc, " & _
                "      IFNULL(cdr_respuesta_base64,'') cb, IFNULL(nombre_archivo,'') na, " & _
                "      IFNULL(ruc_emisor,'') ru " & _
                " FROM tbl_monitor_sunat_pe " & _
                "WHERE tipo_documento='" & SqlTexto(tipDoc) & "' AND serie=" & SqlEntero(serie) & " AND numero=" & SqlEntero(documento) & " " & _
                "ORDER BY id DESC LIMIT 1")
            ' With no row, all five values stay empty, so both XML and CDR lookups fail and the
            ' "nothing available" message is shown.
            If dsMon IsNot Nothing AndAlso dsMon.Tables(0).Rows.Count > 0 Then
                With dsMon.Tables(0).Rows(0)
                    rutaXml = .Item("rx").ToString()
                    rutaCdr = .Item("rc").ToString()
                    cdrB64 = .Item("cb").ToString()
                    nombreArchivo = .Item("na").ToString()
                    rucEmisor = .Item("ru").ToString()
                End With
            End If
            If dsMon IsNot Nothing Then dsMon.Dispose()

            ' 2. XML: ruta directa → ruta inferida bajo ApplicationData
            Dim xmlCrudo As String = ""
            Dim rutaXmlReal As String = ""
            ' Read errors are swallowed: xmlCrudo stays empty and the inferred path below is tried
            ' next.
            If rutaXml.Length > 0 AndAlso File.Exists(rutaXml) Then
                Try
                    xmlCrudo = File.ReadAllText(rutaXml, Encoding.UTF8)
                    rutaXmlReal = rutaXml
                Catch
                End Try
            End If

            ' Path.Combine skips empty segments, so with an empty rucEmisor the inferred path
            ' lacks the RUC folder rather than holding an empty one.
            If xmlCrudo.Length = 0 AndAlso nombreArchivo.Length > 0 Then
                Dim rutaInferido As String = Path.Combine( _
                    Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _
                    "Nano Invoice", "Documentos", rucEmisor, "XMLs", nombreArchivo)
                If File.Exists(rutaInferido) Then
                    Try
                        xmlCrudo = File.ReadAllText(rutaInferido, Encoding.UTF8)
                        rutaXmlReal = rutaInferido
                    Catch
                    End Try
                End If
            End If

            ' 3. CDR: base64 de la BD → ruta directa
            Dim cdrCrudo As String = ""
            Dim rutaCdrReal As String = ""
            ' The database copy wins: the stored file path is read only if decoding yields no
            ' document or throws.
            If cdrB64.Trim.Length > 0 Then
                Try
                    Dim dec As New RegistrodeGuias.Base64Decoder()
                    Dim doc As XmlDocument = dec.DecodeBase64ZipToXml(cdrB64)
                    If doc IsNot Nothing Then
                        cdrCrudo = doc.OuterXml
                        rutaCdrReal = "BD (cdr_respuesta_base64)"
                    End If
                Catch ex As Exception
                    EventLogHelper.LogError("FormVisorXmlCpe.CDR base64", ex, nombreArchivo)
                End Try
            End If

            ' rutaCdrReal records where the CDR came from and is shown later in lblInfo.
            If cdrCrudo.Length = 0 AndAlso rutaCdr.Length > 0 AndAlso File.Exists(rutaCdr) Then
                Try
                    cdrCrudo = File.ReadAllText(rutaCdr, Encoding.UTF8)
                    rutaCdrReal = rutaCdr
                Catch
                End Try
            End If

            ' 4. Si no hay nada, mensaje de error
            If xmlCrudo.Length = 0 AndAlso cdrCrudo.Length = 0 Then
                ' The form is created only when at least one of the two documents has content.
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, _
                    "No hay XML ni CDR para este comprobante. Si recién se emitió, espera a que SunatService lo procese.", _
                    MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            ' 5. Crear y llenar el form
            Dim f As New FormVisorXmlCpe()
            f.Text = String.Format("XML/CDR {0}-{1}-{2}", tipDoc, serie, documento)
            ' Fallback name from the caller's raw strings, e.g. tipDoc "01", serie "1", documento
            ' "25" gives "Comprobante-01-1-25.xml".
            f._nombreArchivo = If(nombreArchivo.Length > 0, nombreArchivo, String.Format("Comprobante-{0}-{1}-{2}.xml", tipDoc, serie, documento))

            ' Formatear y preparar HTML para cada pestaña
            f._tieneXml = (xmlCrudo.Length > 0)
            f._rawXml = xmlCrudo
            ' Both tabs are formatted and coloured here, once, so later tab switches only navigate
            ' to a stored string.
            f._htmlXml = If(f._tieneXml, ColorearXmlHtml(FormatearXml(xmlCrudo)), _
                            InfoHtml("El XML firmado no está disponible en este terminal.", _
                                     "Lo genera y guarda SunatService en el servidor. El CDR sí está disponible en esta ventana."))

            f._tieneCdr = (cdrCrudo.Length > 0)
            f._rawCdr = cdrCrudo
            f._htmlCdr = If(f._tieneCdr, ColorearXmlHtml(FormatearXml(cdrCrudo)), _
                            InfoHtml("El CDR no está disponible.", _
                                     "SunatService aún no registró la respuesta de SUNAT para este comprobante."))

            ' Pestaña inicial: XML si existe, sino CDR
            f._paneInicial = If(f._tieneXml, Pane.Xml, Pane.Cdr)

            ' The label shows the path actually read, or the database marker for a decoded CDR,
            ' not necessarily the path stored in the row.
            f.lblInfo.Text = String.Format("{0}-{1}-{2}   ·   XML: {3}   ·   CDR: {4}", _
                tipDoc, serie, documento, _
                If(f._tieneXml, rutaXmlReal, "no disponible"), _
                If(f._tieneCdr, rutaCdrReal, "no disponible"))

            ' Without a DockPanel the form opens as a normal floating window.
            If dock IsNot Nothing Then
                f.Show(dock, DockState.Document)
            Else
                f.Show()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("FormVisorXmlCpe.Mostrar", ex, String.Format("{0}-{1}-{2}", tipDoc, serie, documento))
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, _
                String.Format("No se pudo abrir el visor de XML/CDR: {0}", ex.Message), _
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ' Texto seguro para usar entre comillas simples en MySQL.
    Private Shared Function SqlTexto(ByVal valor As String) As String
        ' Backslashes are doubled before quotes so that an input ending in a backslash cannot
        ' escape the closing quote; Nothing becomes an empty literal.
        Return If(valor, "").Replace("\", "\\").Replace("'", "''")
    End Function

    ' Número entero seguro para MySQL; si no es un entero no coincide con nada.
    Private Shared Function SqlEntero(ByVal valor As String) As String
        Dim n As Long
        ' Long.TryParse accepts surrounding spaces and leading zeros, so " 0012 " becomes "12";
        ' "F001" becomes "NULL", and "serie=NULL" is never true in SQL.
        If Long.TryParse(valor, n) Then Return n.ToString(Globalization.CultureInfo.InvariantCulture)
        Return "NULL"
    End Function

    ' =========================================================================
    ' Form lifecycle
    ' =========================================================================
    Public Sub New()
        ' Controls are built in code; the visor has no designer layout.
        Me.SuspendLayout()

        ' ---- ToolStrip ----
        ToolStrip = New System.Windows.Forms.ToolStrip()
        ToolStrip.GripStyle = ToolStripGripStyle.Hidden
        ToolStrip.ImageScalingSize = New Size(16, 16)

        ' ---- Botón XML firmado ----
        btnXml = New ToolStripButton()
        btnXml.Text = "XML firmado"
        btnXml.DisplayStyle = ToolStripItemDisplayStyle.Text

        ' ---- Botón CDR ----
        btnCdr = New ToolStripButton()
        btnCdr.Text = "CDR (respuesta SUNAT)"
        btnCdr.DisplayStyle = ToolStripItemDisplayStyle.Text

        ' ---- Botón guardar ----
        btnGuardar = New ToolStripButton()
        btnGuardar.Text = "Guardar en…"
        btnGuardar.DisplayStyle = ToolStripItemDisplayStyle.Text

        ' ---- Info (al extremo derecho) ----
        lblInfo = New ToolStripLabel()
        lblInfo.ForeColor = Color.FromArgb(90, 90, 90)

        ' Buttons are added in tab order, and lblInfo goes last after a separator.
        ToolStrip.Items.AddRange(New ToolStripItem() {btnXml, btnCdr, _
                                         New ToolStripSeparator(), _
                                         btnGuardar, _
                                         New ToolStripSeparator(), _
                                         lblInfo})

        ' ---- WebView2 ----
        WebView = New WebView2()
        WebView.Dock = DockStyle.Fill

        ' ---- Controles ----
        CType(WebView, System.ComponentModel.ISupportInitialize).BeginInit()
        ' The WebView is added before the ToolStrip, so the ToolStrip sits later in the z-order
        ' and is docked first at the top; the Fill WebView then takes the remaining area.
        Controls.Add(WebView)
        Controls.Add(ToolStrip)
        Me.ClientSize = New System.Drawing.Size(900, 640)
        Me.Text = "Visor XML / CDR"
        CType(WebView, System.ComponentModel.ISupportInitialize).EndInit()

        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private Sub FormVisorXmlCpe_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' La pestaña inicial se aplica cuando el DockContent se muestra por primera vez.
        _paneActual = _paneInicial
        ' Buttons are marked before the browser exists, so the correct tab looks selected even
        ' while the HTML is still buffered.
        ActualizarBotones()
        InicializarWebViewAsync()
    End Sub

    Private Async Function InicializarWebViewAsync() As Task
        ' Callers do not await this function; the flag prevents a second setup if Shown fires
        ' again.
        If _initIntentada Then Return
        _initIntentada = True

        ' Without the runtime, _webviewReady stays False. Tab clicks then update the buttons, buffer
        ' the HTML and show the pane's XML as plain text.
        If String.IsNullOrEmpty(WebView2RuntimeInstalado()) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, _
                "WebView2 Runtime no está instalado; no se puede mostrar el visor coloreado.", _
                MessageBoxEffects.MessageType.ErrorType)
            ' Without the runtime the WebView2 shows nothing (under Mono its painting fails): it is hidden.
            WebView.Visible = False
            ' The TextBox is brought to the front so it is docked last and fills the space below
            ' the ToolStrip.
            _txtPlano = New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9)}
            Controls.Add(_txtPlano)
            _txtPlano.BringToFront()
            MostrarPane(_paneActual)
            Return
        End If

        Try
            ' A per-user data folder under LocalApplicationData is passed explicitly and created
            ' if absent, because the WebView2 environment needs a writable user-data folder.
            Dim carpetaLocal As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            Dim carpetaDatos As String = Path.Combine(carpetaLocal, "RalraLio", "WebView2")
            If Not Directory.Exists(carpetaDatos) Then Directory.CreateDirectory(carpetaDatos)

            Dim entorno As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(Nothing, carpetaDatos, Nothing)
            ' The form may be closed while awaiting, so each continuation checks for disposal
            ' before touching the control.
            If Me.IsDisposed OrElse WebView Is Nothing OrElse WebView.IsDisposed Then Return

            Await WebView.EnsureCoreWebView2Async(entorno)
            If Me.IsDisposed OrElse WebView Is Nothing OrElse WebView.IsDisposed Then Return

            ' Developer tools and the status bar are off, while the default context menu stays on
            ' so text can still be copied.
            If WebView.CoreWebView2 IsNot Nothing Then
                WebView.CoreWebView2.Settings.AreDevToolsEnabled = False
                WebView.CoreWebView2.Settings.AreDefaultContextMenusEnabled = True
                WebView.CoreWebView2.Settings.IsStatusBarEnabled = False
            End If

            ' From here on, MostrarPane navigates directly; rendering _paneActual applies any tab
            ' the user picked during setup.
            _webviewReady = True
            MostrarPane(_paneActual)
        Catch ex As Exception
            ' On failure _webviewReady stays False, so later tab clicks only buffer HTML and the
            ' view stays empty.
            EventLogHelper.LogError("FormVisorXmlCpe.InicializarWebViewAsync", ex, _nombreArchivo)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, _
                String.Format("No se pudo inicializar el visor: {0}", ex.Message), _
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Function

    ''' <summary>
    ''' Returns the installed runtime version, or "" when it is absent or the registry cannot be
    ''' read; callers test only for empty.
    ''' </summary>
    Private Function WebView2RuntimeInstalado() As String
        ' Consulta en el registro la versión instalada del WebView2 Runtime.
        Try
            Dim rutasClave As String() = {
                "SOFTWARE\Microsoft\EdgeUpdate\Clients\{F3017226-FE2A-4295-8BDF-00C3A9A7E4C5}",
                "SOFTWARE\WOW6432Node\Microsoft\EdgeUpdate\Clients\{F3017226-FE2A-4295-8BDF-00C3A9A7E4C5}"
            }
            For Each ruta As String In rutasClave
                Using clave As RegistryKey = Registry.LocalMachine.OpenSubKey(ruta)
                    If clave IsNot Nothing Then
                        Dim pv As String = TryCast(clave.GetValue("pv"), String)
                        If Not String.IsNullOrEmpty(pv) AndAlso pv <> "0.0.0.0" Then Return pv
                    End If
                End Using
            Next
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Single entry point for switching tabs: it updates the state, the buttons, the plain-text box
    ''' if present, and the browser or its buffer.
    ''' </summary>
    Private Sub MostrarPane(p As Pane)
        _paneActual = p
        ActualizarBotones()
        Dim html As String = If(p = Pane.Cdr, _htmlCdr, _htmlXml)
        ' Empty raw text makes FormatearXml fail to parse and return the input, so a missing
        ' document shows an empty box rather than the info HTML.
        If _txtPlano IsNot Nothing Then _txtPlano.Text = FormatearXml(If(p = Pane.Cdr, _rawCdr, _rawXml))
        If _webviewReady AndAlso WebView.CoreWebView2 IsNot Nothing Then
            WebView.CoreWebView2.NavigateToString(html)
        Else
            ' Only the last requested page is buffered; earlier switches made while not ready are
            ' overwritten.
            _pendingHtml = html
        End If
    End Sub

    Private Sub ActualizarBotones()
        ' The two Checked flags are derived from one field, so exactly one tab button is marked at
        ' any time.
        btnXml.Checked = (_paneActual = Pane.Xml)
        btnCdr.Checked = (_paneActual = Pane.Cdr)
    End Sub

    Private Sub btnXml_Click(sender As Object, e As EventArgs) Handles btnXml.Click
        MostrarPane(Pane.Xml)
    End Sub

    Private Sub btnCdr_Click(sender As Object, e As EventArgs) Handles btnCdr.Click
        MostrarPane(Pane.Cdr)
    End Sub

    Private Sub WebView_CoreWebView2InitializationCompleted(sender As Object, e As CoreWebView2InitializationCompletedEventArgs) Handles WebView.CoreWebView2InitializationCompleted
        ' Navigates the buffered page once the core is up, then clears the buffer so it is not
        ' shown again.
        If e.IsSuccess AndAlso _pendingHtml.Length > 0 AndAlso WebView.CoreWebView2 IsNot Nothing Then
            WebView.CoreWebView2.NavigateToString(_pendingHtml)
            _pendingHtml = ""
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Saves the tab that is visible, using the text as read from its source rather than the
        ' indented display version.
        Dim esCdr As Boolean = (_paneActual = Pane.Cdr)
        Dim raw As String = If(esCdr, _rawCdr, _rawXml)

        If String.IsNullOrEmpty(raw) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, _
                "No hay contenido para guardar en esta pestaña.", _
                MessageBoxEffects.MessageType.ErrorType)
            Return
        End If

        ' El CDR va con prefijo R-, el XML firmado va como "nombre.xml"
        Dim nombre As String = If(esCdr, "R-" & _nombreArchivo, _nombreArchivo)
        ' The check ignores case, e.g. "F001-25.XML" is kept, while "F001-25" becomes
        ' "F001-25.xml"; for the CDR, "F001-25.xml" becomes "R-F001-25.xml".
        If Not nombre.ToLower().EndsWith(".xml") Then nombre &= ".xml"

        ' Only a folder is chosen; an existing file with the same name is overwritten without
        ' asking.
        Using dlg As New FolderBrowserDialog()
            dlg.Description = "Elige la carpeta donde guardar " & nombre
            If dlg.ShowDialog() = DialogResult.OK Then
                Try
                    Dim rutaDest As String = Path.Combine(dlg.SelectedPath, nombre)
                    ' UTF8Encoding(False) writes no byte-order mark, so the file starts directly
                    ' with the XML text.
                    File.WriteAllText(rutaDest, raw, New UTF8Encoding(False))
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, _
                        String.Format("Archivo guardado: {0}", nombre), _
                        MessageBoxEffects.MessageType.Success)
                Catch ex As Exception
                    EventLogHelper.LogError("FormVisorXmlCpe.Guardar", ex, nombre)
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, _
                        String.Format("No se pudo guardar el archivo: {0}", ex.Message), _
                        MessageBoxEffects.MessageType.ErrorType)
                End Try
            End If
        End Using
    End Sub

    ' =========================================================================
    ' Formateador + colorización
    ' =========================================================================
    Private Shared Function FormatearXml(ByVal xmlCrudo As String) As String
        Try
            ' PreserveWhitespace False drops the original indentation so the writer can re-indent
            ' uniformly with two spaces and CRLF.
            Dim doc As New XmlDocument() With {.PreserveWhitespace = False}
            doc.LoadXml(xmlCrudo)
            ' The declaration is written only when the source document began with one, so
            ' formatting neither adds nor removes it.
            Dim ajustes As New XmlWriterSettings With {
                .Indent = True,
                .IndentChars = "  ",
                .NewLineChars = vbCrLf,
                .Encoding = New UTF8Encoding(False),
                .OmitXmlDeclaration = (doc.FirstChild Is Nothing OrElse doc.FirstChild.NodeType <> XmlNodeType.XmlDeclaration)
            }
            Using ms As New MemoryStream()
                Using writer As XmlWriter = XmlWriter.Create(ms, ajustes)
                    doc.Save(writer)
                End Using
                ' No BOM is emitted, so the string starts with "<" rather than an invisible U+FEFF
                ' character.
                Return New UTF8Encoding(False).GetString(ms.ToArray())
            End Using
        Catch
            ' Unparseable input, including an empty string, is returned unchanged and then
            ' coloured as it stands.
            Return xmlCrudo
        End Try
    End Function

    Private Shared Function HtmlEnc(ByVal s As String) As String
        ' "&" is replaced first; otherwise the "&lt;" produced for "<" would turn into "&amp;lt;".
        Return s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    ''' <summary>
    ''' Receives one markup token from "&lt;" to its closing "&gt;" and returns it as HTML spans for
    ''' punctuation, name, attributes and values.
    ''' </summary>
    Private Shared Function ColorearTag(ByVal tag As String) As String
        If tag.StartsWith("<?") Then Return "<span class='pi'>" & HtmlEnc(tag) & "</span>"
        If tag.StartsWith("<!--") Then Return "<span class='com'>" & HtmlEnc(tag) & "</span>"
        ' After the comment check, any other "<!" token, such as a DOCTYPE or a CDATA section
        ' passed in by ColorearXmlHtml, is styled like a processing instruction.
        If tag.StartsWith("<!") Then Return "<span class='pi'>" & HtmlEnc(tag) & "</span>"

        Dim sb As New StringBuilder()
        ' Strips the outer "<" and ">": for "<a/>" body becomes "a/" and then "a" with
        ' selfClosing; for "</a>", "/a" becomes "a" with isClose.
        Dim body As String = tag.Substring(1, tag.Length - 2)
        Dim selfClosing As Boolean = body.EndsWith("/")
        If selfClosing Then body = body.Substring(0, body.Length - 1)
        Dim isClose As Boolean = body.StartsWith("/")
        If isClose Then body = body.Substring(1)

        Dim attrs As String = ""
        Dim tagName As String
        ' The tag name ends at the first space, tab or line break; the rest, including that
        ' whitespace, is the attribute text.
        Dim sp As Integer = body.IndexOfAny(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf})
        If sp < 0 Then
            tagName = body
        Else
            tagName = body.Substring(0, sp)
            attrs = body.Substring(sp)
        End If

        sb.Append("<span class='pun'>&lt;" & If(isClose, "/", "") & "</span>")
        sb.Append("<span class='tag'>" & HtmlEnc(tagName) & "</span>")

        If attrs.Trim.Length > 0 Then
            ' Matches name=value pairs with double- or single-quoted values, allowing spaces
            ' around "=", e.g. ' schemeID="6"' yields name schemeID and value "6" with its quotes.
            Dim re As New Regex("([^\s=]+)\s*=\s*(""[^""]*""|'[^']*')")
            Dim lastPos As Integer = 0
            For Each m As Match In re.Matches(attrs)
                ' Text between matches, usually the separating spaces, is copied escaped so the
                ' original spacing is kept.
                If m.Index > lastPos Then sb.Append(HtmlEnc(attrs.Substring(lastPos, m.Index - lastPos)))
                sb.Append("<span class='att'>" & HtmlEnc(m.Groups(1).Value) & "</span>")
                sb.Append("<span class='pun'>=</span>")
                sb.Append("<span class='val'>" & HtmlEnc(m.Groups(2).Value) & "</span>")
                lastPos = m.Index + m.Length
            Next
            ' Trailing attribute text after the last match is copied escaped, so nothing from the
            ' tag body is lost.
            If lastPos < attrs.Length Then sb.Append(HtmlEnc(attrs.Substring(lastPos)))
        End If

        sb.Append("<span class='pun'>" & If(selfClosing, "/", "") & "&gt;</span>")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Walks the indented XML once, sending each markup token to ColorearTag and escaping the text
    ''' between tokens, then wraps the result in a pre block.
    ''' </summary>
    Private Shared Function ColorearXmlHtml(ByVal xmlIndentado As String) As String
        Dim sb As New StringBuilder()
        Dim xml As String = xmlIndentado
        Dim pos As Integer = 0

        While pos < xml.Length
            Dim c As Char = xml(pos)
            If c = "<"c Then
                Dim commentEnd As Integer
                ' Comments and CDATA are measured to their own terminators, so a ">" inside them
                ' does not end the token early.
                If pos + 4 <= xml.Length AndAlso xml.Substring(pos, 4) = "<!--" Then
                    commentEnd = xml.IndexOf("-->", pos)
                    ' commentEnd + 2 points at the final ">" of "-->"; without a terminator the
                    ' token runs to the end of the string.
                    commentEnd = If(commentEnd < 0, xml.Length - 1, commentEnd + 2)
                ElseIf pos + 9 <= xml.Length AndAlso xml.Substring(pos, 9) = "<![CDATA[" Then
                    commentEnd = xml.IndexOf("]]>", pos)
                    commentEnd = If(commentEnd < 0, xml.Length - 1, commentEnd + 2)
                Else
                    ' An ordinary tag ends at the next ">", or at the end of the string if none
                    ' remains.
                    commentEnd = xml.IndexOf(">"c, pos)
                    If commentEnd < 0 Then commentEnd = xml.Length - 1
                End If
                sb.Append(ColorearTag(xml.Substring(pos, commentEnd - pos + 1)))
                pos = commentEnd + 1
            Else
                Dim nextTag As Integer = xml.IndexOf("<"c, pos)
                If nextTag < 0 Then nextTag = xml.Length
                Dim texto As String = xml.Substring(pos, nextTag - pos)
                ' Only text with visible characters gets a span; whitespace-only runs are copied
                ' as is, keeping the indentation and line breaks.
                If texto.Trim.Length > 0 Then
                    sb.Append("<span class='txt'>" & HtmlEnc(texto) & "</span>")
                Else
                    sb.Append(HtmlEnc(texto))
                End If
                pos = nextTag
            End If
        End While

        ' The pre block with white-space:pre keeps the CRLFs and two-space indentation from
        ' FormatearXml.
        Return EnvolverHtml("<pre>" & sb.ToString() & "</pre>")
    End Function

    ''' <summary>
    ''' Both strings are escaped, so the message text is shown literally inside the centred info
    ''' box.
    ''' </summary>
    Private Shared Function InfoHtml(ByVal titulo As String, ByVal detalle As String) As String
        Dim body As String = "<div class='info'><div class='info-t'>" & HtmlEnc(titulo) & _
                             "</div><div class='info-d'>" & HtmlEnc(detalle) & "</div></div>"
        Return EnvolverHtml(body)
    End Function

    ''' <summary>
    ''' Builds the complete page passed to NavigateToString; the stylesheet defines every class used
    ''' by ColorearTag, ColorearXmlHtml and InfoHtml.
    ''' </summary>
    Private Shared Function EnvolverHtml(ByVal contenido As String) As String
        Dim sb As New StringBuilder()
        sb.Append("<!DOCTYPE html><html><head><meta charset='utf-8'>")
        sb.Append("<meta name='color-scheme' content='light'>")
        sb.Append("<style>")
        sb.Append("html,body{margin:0;padding:0;background:#fbfbfd;color:#1f2328;}")
        ' white-space:pre disables wrapping, so long lines scroll horizontally instead of breaking
        ' the indentation.
        sb.Append("pre{margin:0;padding:14px 16px;font-family:Consolas,'Cascadia Mono','Courier New',monospace;font-size:13px;line-height:1.5;white-space:pre;}")
        sb.Append(".pun{color:#6e7781;}")          ' < / = > — gris-azulado
        sb.Append(".tag{color:#116329;font-weight:600;}")     ' tag name — verde
        sb.Append(".att{color:#953800;}")          ' atributo — naranja suave
        sb.Append(".val{color:#0a3069;}")          ' valor "..." — azul oscuro
        sb.Append(".txt{color:#1f2328;}")          ' texto plano
        sb.Append(".com{color:#6a737d;font-style:italic;}")  ' comentario <!--...-->
        sb.Append(".pi{color:#8250df;}")           ' processing instruction <?...?> y <!...>
        sb.Append(".info{font-family:'Segoe UI',sans-serif;padding:48px;text-align:center;}")
        sb.Append(".info-t{font-size:16px;font-weight:600;color:#1f2328;margin-bottom:10px;}")
        sb.Append(".info-d{font-size:13px;color:#57606a;max-width:560px;margin:0 auto;line-height:1.5;}")
        sb.Append("</style></head><body>")
        sb.Append(contenido)
        sb.Append("</body></html>")
        Return sb.ToString()
    End Function
End Class
