' Lists the dispatch guides (guías) in the vw_regguias view for a date range and optional filters,
' and drives the actions on each row: editing, PDF viewing and printing, annulment, XML
' regeneration, and sending to and querying SUNAT. Guias fills LstDetalle. Tooltips and a
' manager-only summary panel are then built from its column headers. Clicking a selected row
' enables the row actions according to its status column. The SUNAT button first gets an access
' token through CreaToken, sends every pending "-09-" zip in the documents folder, and then lets
' ConsultaTicket poll each unresolved ticket in tbl_monitor_sunat_gre. That table is the shared
' state: code 0 is read as accepted by the PDF, print and regeneration checks, while NULL, 'NULL'
' and 98 mark tickets that are still polled.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Text.Json
Imports System.Windows.Forms.ListView
Imports System.Xml
Imports Ghostscript.NET
Imports Ionic.Utils.Zip
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Web.WebView2.Core

''' <summary>
''' Code behind the guide register form; the nested classes at the end carry the CDR decoder and the
''' JSON shapes returned by the SUNAT token and ticket endpoints.
''' </summary>
Public Class RegistrodeGuias
    ''' <summary>
    ''' Switches the whole toolbar and the annul menu item together; Guias and btnExcel_Click turn
    ''' it off while they work and back on afterwards.
    ''' </summary>
    Private Sub ActivaTools(Opcion As Boolean)
        mnuanular.Enabled = Opcion
        btnanular.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btncpesunat.Enabled = Opcion
        btnPdfExportar.Enabled = Opcion
        btnPrinter.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Sets the per-row actions (annul, PDF, SUNAT, print) to Opcion, but Excel export follows only
    ''' whether the list has rows, so ActivaToolsP(False) after a search leaves export on for a
    ''' non-empty result and the row actions off until a row is clicked.
    ''' </summary>
    Private Sub ActivaToolsP(Opcion As Boolean)
        mnuanular.Enabled = Opcion
        btnanular.Enabled = Opcion
        btnPdfExportar.Enabled = Opcion
        btncpesunat.Enabled = Opcion
        btnPrinter.Enabled = Opcion
        btnExcel.Enabled =
        If(LstDetalle.Items.Count > 0, True, False)
    End Sub
    ''' <summary>
    ''' Runs on MouseUp when there is a selection: every context-menu item is cleared first, then
    ''' PediFact re-enables them if the selected row's status allows it.
    ''' </summary>
    Private Sub MouseEvento()
        Call DesactivaMenuEmergente()
        Call PediFact()
    End Sub
#Region "Tooltip"

    Private Sub PediFact()
        Dim xest As String = "14"
        Dim xStock As String = "Sin Reserva"
        Dim xtdoc As String = ""
        ' Column 14 of the selected row holds the status and always overwrites the initial "14";
        ' the text is converted to Integer when passed to ValidaEstado, so non-numeric text there
        ' throws.
        xest = LstDetalle.SelectedItems.Item(0).SubItems(14).Text
        Call ValidaEstado(xtdoc, xest, xStock)
    End Sub

    ''' <summary>
    ''' Status 99 or 5 keeps every context-menu item disabled and leaves the toolbar buttons as they
    ''' were; any other status enables all menu items plus the PDF, annul, SUNAT and print buttons.
    ''' </summary>
    Private Sub ValidaEstado(xtdoc As String, xest As Integer, xStock As String)
        If xest = 99 Or xest = 5 Then
            DesactivaMenuEmergente()
        Else
            DesactivaMenuEmergente(True)
            btnPdfExportar.Enabled = True
            btnanular.Enabled = True
            btncpesunat.Enabled = True
            btnPrinter.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Walks only the top-level items of mnuGuia and skips separators and other non-menu items;
    ''' called with no argument it disables them all.
    ''' </summary>
    Private Sub DesactivaMenuEmergente(Optional opcion As Boolean = False)
        For Each Item As ToolStripItem In mnuGuia.Items
            If TypeOf (Item) Is ToolStripMenuItem Then
                Item.Enabled = opcion
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Column 0 of the selected row is the serie and column 1 the correlativo; a blank serie cell
    ''' returns without opening the editor.
    ''' </summary>
    Sub EditarGuia()
        If LstDetalle.SelectedItems.Item(0).Text.Trim.Length = 0 Then Exit Sub
        ' Both cells go through CInt, so the row's first two cells must be numeric or this line
        ' throws.
        Guiadoc.CargaDocumento(CInt(LstDetalle.SelectedItems.Item(0).Text), CInt(LstDetalle.SelectedItems.Item(0).SubItems(1).Text))
        Guiadoc.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub
    ''' <summary>
    ''' Rebuilds the list from vw_regguias; the final ActivaTools(True) followed by
    ''' ActivaToolsP(False) leaves search on, export on only with rows, and the row actions off
    ''' until a row is clicked.
    ''' </summary>
    Private Sub Guias()
        ActivaTools(False)
        Dim vwhere As String = " "
        If TxtIdSerie.Text.Length > 0 Then
            ' A filter is prefixed with " AND" only when vwhere already has text; commas become
            ' separate quoted values, so TxtIdSerie "1,2" yields serie in('1','2'), after
            ' backslashes and single quotes are doubled so each value stays a single literal.
            vwhere = vwhere & IIf(Len(vwhere.Trim) > 0, " AND", "") & "  serie in('" & TxtIdSerie.Text.Replace("\", "\\").Replace("'", "''").Replace(",", "','") & "')"
        End If
        If TxtIdDocumento.Text.Length > 0 Then
            vwhere = vwhere & IIf(Len(vwhere.Trim) > 0, " AND", "") & "  documento in('" & TxtIdDocumento.Text.Replace("\", "\\").Replace("'", "''").Replace(",", "','") & "')"
        End If
        If TxtCliente.Text.Trim.Length > 0 Then
            ' RazonSocial and comentarios are matched as substrings through LIKE '%...%'; commas
            ' here stay literal, unlike serie and documento.
            vwhere = vwhere & IIf(Len(vwhere.Trim) > 0, " AND", "") & "  RazonSocial like '%" & TxtCliente.Text.Replace("\", "\\").Replace("'", "''") & "%'"
        End If
        If TxtCom.Text.Trim.Length > 0 Then
            vwhere = vwhere & IIf(Len(vwhere.Trim) > 0, " AND", "") & "  comentarios like '%" & TxtCom.Text.Replace("\", "\\").Replace("'", "''") & "%'"
        End If
        ' Dates are parsed with CDate from the text boxes and sent as yyyy-MM-dd; vwhere starts as
        ' one space, so the joining " AND " is added only when a filter was appended, and with no
        ' filters the query ends right after the date range with the newest guides first.
        Dim vquery As String = "select * from vw_regguias where fecha between '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" & IIf(Len(vwhere.Trim) > 0, " AND ", "") & vwhere & " Order by fecha desc, hora desc "
        Call ListViewLS(LstDetalle, vquery, False, "", 0, -1)
        ' Tooltips and the summary read LstDetalle's headers and rows, so they must run after
        ' ListViewLS has refilled it.
        MostrarDetalleSunatEnTooltip()
        PintarResumenGuias()
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    ''' <summary>
    ''' Muestra en el ToolTip de cada fila el detalle SUNAT y las observaciones
    ''' de la guía, tomados de las columnas "sunat" y "observ...".
    ''' </summary>
    Private Sub MostrarDetalleSunatEnTooltip()
        Try
            LstDetalle.ShowItemToolTips = True

            ' Localiza por nombre de cabecera (case-insensitive) las columnas
            ' que realmente traen informacion util.
            Dim idxSunat As Integer = -1
            Dim idxObser As Integer = -1
            ' If several headers start with "observ", the last one wins; the SUNAT column must be
            ' exactly "sunat" after trimming and lowercasing.
            For c As Integer = 0 To LstDetalle.Columns.Count - 1
                Dim titulo As String = LstDetalle.Columns(c).Text.Trim().ToLower()
                If titulo = "sunat" Then idxSunat = c
                If titulo.StartsWith("observ") Then idxObser = c
            Next

            ' With neither column present, no row's tooltip is touched.
            If idxSunat < 0 AndAlso idxObser < 0 Then Exit Sub

            For Each item As ListViewItem In LstDetalle.Items
                Dim partes As New List(Of String)

                ' The index is checked against each row's own SubItems count, which guards rows
                ' with fewer cells than the header has columns.
                If idxSunat >= 0 AndAlso idxSunat < item.SubItems.Count Then
                    Dim detSunat As String = item.SubItems(idxSunat).Text.Trim()
                    If detSunat.Length > 0 Then partes.Add("SUNAT: " & detSunat)
                End If

                If idxObser >= 0 AndAlso idxObser < item.SubItems.Count Then
                    Dim detObser As String = item.SubItems(idxObser).Text.Trim()
                    If detObser.Length > 0 Then partes.Add("Observación: " & detObser)
                End If

                ' Rows whose two cells are both blank keep whatever ToolTipText they had;
                ' otherwise the tooltip shows the "SUNAT:" line and the "Observación:" line, one
                ' per line.
                If partes.Count > 0 Then
                    item.ToolTipText = String.Join(vbCrLf, partes)
                End If
            Next
        Catch
            ' El ToolTip es un plus de informacion; si algo falla, la lista
            ' sigue mostrando el estado y no interrumpe el flujo de la pantalla.
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the form as soon as it closes.
    ''' </summary>
    Private Sub RegistrodeGuias_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Enter, when the form receives the key, repeats the search through btnBuscar_Click.
    ''' </summary>
    Private Sub RegistrodeGuias_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnBuscar_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Index 0 of dtModo is the mode in which a double-click opens the editor; the context menu
    ''' starts fully disabled until a row is clicked.
    ''' </summary>
    Private Sub RegistrodeGuias_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        dtModo.SelectedIndex = 0
        HtmlString.FormBaccolor(Me)
        SetupContextMenuIcons()
        DesactivaMenuEmergente()
    End Sub

    ''' <summary>
    ''' Asigna iconos a las opciones del ContextMenuStrip.
    ''' </summary>
    Private Sub SetupContextMenuIcons()
        ' Icon failures are swallowed, so the menu still works without images.
        Try
            Dim iconColor As Color = Color.FromArgb(64, 64, 64)
            Dim deleteColor As Color = Color.FromArgb(192, 57, 43)

            mnuVerPDF.Image = IconHelper.GetIcon(IconHelper.IconType.Eye, iconColor, 16)
            mnuanular.Image = IconHelper.GetIcon(IconHelper.IconType.Ban, deleteColor, 16) ' Ban en rojo para acción destructiva
            mnuxml.Image = IconHelper.GetIcon(IconHelper.IconType.Hash, iconColor, 16)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Editing opens only with dtModo at index 0; any other index shows a notice instead.
    ''' </summary>
    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        If dtModo.SelectedIndex = 0 Then
            EditarGuia()
        Else
            MsgBox("Debe estar en modo resumido de la navegación para ver el formulario de la guía", MsgBoxStyle.Information, "Mensaje")
        End If
    End Sub
    Private Sub DeshabilitaBotones(Opcion As Boolean)
        LstDetalle.Items.Clear()
    End Sub

    ''' <summary>
    ''' Tags Guiadoc with "Nuevo" before docking it as a document, whereas EditarGuia loads an
    ''' existing serie and correlativo into it.
    ''' </summary>
    Sub NuevaGuia()
        Guiadoc.Tag = "Nuevo"
        Guiadoc.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub
    ''' <summary>
    ''' Recursively sets the attribute on node and on every descendant element; text, comments and
    ''' other non-element nodes end the recursion. The attribute is created through the node's
    ''' OwnerDocument, so node must belong to a document.
    ''' </summary>
    Private Sub AddAttribute(node As XmlNode, ByVal attribute As String, ByVal value As String)
        If node.NodeType = XmlNodeType.Element Then
            node.Attributes.Append(node.OwnerDocument.CreateAttribute((attribute)))
            node.Attributes(attribute).Value = value
            For Each item As XmlNode In node.ChildNodes
                AddAttribute(item, attribute, value)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Leaving the list disables every context-menu item; they come back only on the next MouseUp
    ''' over a selected row.
    ''' </summary>
    Private Sub LstDetalle_LostFocus(sender As Object, e As EventArgs) Handles LstDetalle.LostFocus
        Call DesactivaMenuEmergente(False)
    End Sub

    Private Sub LstDetalle_MouseUp(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseUp
        If LstDetalle.SelectedItems.Count > 0 Then MouseEvento()
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        NuevaGuia()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Call Guias()
    End Sub

    ''' <summary>
    ''' Exports the list's current rows and columns through xmlClassExport and opens the file; the
    ''' tools are off meanwhile and end in the same state Guias leaves them in.
    ''' </summary>
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim ex As New xmlClassExport()
        Dim xfile As String = ex.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(xfile)
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub mnuVerPDF_Click(sender As Object, e As EventArgs) Handles mnuVerPDF.Click
        Call PDF()
    End Sub
    ''' <summary>
    ''' The PDF is built only when GuiaAceptadaEnSunat finds an accepted record; otherwise vfile
    ''' stays empty, File.Exists is false and no viewer opens. Any exception, including one from
    ''' CInt, is shown in a message box.
    ''' </summary>
    Private Sub PDF()
        Try
            Dim vfile As String = ""
            Dim vserie As String = LstDetalle.SelectedItems(0).Text
            Dim vcorrelativo As String = LstDetalle.SelectedItems.Item(0).SubItems(1).Text
            If Me.GuiaAceptadaEnSunat(vserie, vcorrelativo) Then
                vfile = PDFInvocador.PdfGuia(CInt(vserie), CInt(vcorrelativo), Declaraciones.Ruta, False)
            Else
                MsgBox("Este documento no esta aceptado en sunat", MsgBoxStyle.Critical, "NANO Invoice")
            End If
            If System.IO.File.Exists(vfile) Then
                FormReportPDFViewer.MostrarPDF(vfile, $"Guía {vserie}-{vcorrelativo}", DockPanel)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Indica si la guía figura aceptada en SUNAT (code 0 en
    ''' tbl_monitor_sunat_gre o en tbl_monitor_gre).
    ''' </summary>
    Private Function GuiaAceptadaEnSunat(serie As String, correlativo As String) As Boolean
        ' tbl_monitor_sunat_gre is checked first and a hit there skips the second query; the two
        ' tables spell the column Code and code.
        If Me.CuentaGuiasAceptadas("tbl_monitor_sunat_gre", "Code", serie, correlativo) > 0 Then
            Return True
        End If
        If Me.CuentaGuiasAceptadas("tbl_monitor_gre", "code", serie, correlativo) > 0 Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Cuenta los registros de la guía con code 0 en la tabla/columna
    ''' indicadas. 0 ante cualquier error.
    ''' </summary>
    Private Function CuentaGuiasAceptadas(tabla As String, colCode As String, serie As String, correlativo As String) As Integer
        ' Table and column names are inserted as given, and only serie and correlativo are
        ' quote-escaped. Val turns the scalar into a number, so an empty or non-numeric result
        ' counts as 0, and any exception also returns 0, so a failed lookup reads as "not
        ' accepted".
        Try
            Return CInt(Val(Conexion.BuscarDato($"SELECT COUNT(*) FROM {tabla} WHERE Serie='{serie.Replace("'", "''")}' AND Correlativo='{correlativo.Replace("'", "''")}' AND {colCode}=0", 0)))
        Catch
            Return 0
        End Try
    End Function
    Private Sub btnPdfExportar_Click(sender As Object, e As EventArgs) Handles btnPdfExportar.Click
        Call PDF()
    End Sub

    Private Sub mnuanular_Click(sender As Object, e As EventArgs) Handles mnuanular.Click
        ANularGuia()
    End Sub

    ''' <summary>
    ''' After confirmation, calls sp_anulaguia with the selected row's serie and correlativo as
    ''' quoted strings and shows the first cell of the first returned row, if there is one.
    ''' </summary>
    Private Sub ANularGuia()
        Dim mensaje As String = MsgBox("Desea anular la guía de todas maneras?", MsgBoxStyle.YesNo, "Nano Invoice")
        ' MsgBox's result was stored as text in mensaje, so it is converted back to a number
        ' before being compared with vbYes.
        If CType(mensaje, Double) = vbYes Then
            Dim xds As New DataSet
            xds = CargaDS("CALL sp_anulaguia('" & LstDetalle.SelectedItems(0).Text.Replace("'", "''") &
                                    "', '" & LstDetalle.SelectedItems.Item(0).SubItems(1).Text.Replace("'", "''") & "')")
            If xds.Tables(0).Rows.Count > 0 Then MsgBox(xds.Tables(0).Rows(0).Item(0).ToString)
            xds.Dispose()

        End If
    End Sub

    Private Sub btnanular_Click(sender As Object, e As EventArgs) Handles btnanular.Click
        Call ANularGuia()
    End Sub

    ''' <summary>
    ''' Polls SUNAT for every monitor row whose code is NULL, the text 'NULL' or '98', and writes
    ''' the outcome back by ticket. The code written decides whether the row is polled again: 98 and
    ''' codes left unchanged keep it in the next run's query, while 0, 95, 96, 97 and 99 take it
    ''' out.
    ''' </summary>
    Private Sub ConsultaTicket(token As String)
        Try
            Dim tbl As DataSet = CargaDS("SELECT * FROM tbl_monitor_sunat_gre WHERE Code IS NULL OR Code='NULL' OR Code='98'")
            ' The pending query runs before the token check, so with nothing pending the method
            ' returns without logging a missing token.
            If tbl.Tables(0).Rows.Count = 0 Then Exit Sub

            ' Sin token SUNAT no se puede consultar: no falla la llamada; se deja
            ' la fila intacta para reintentar en la proxima ejecucion.
            If String.IsNullOrWhiteSpace(token) Then
                EventLogHelper.LogError("ConsultaTicket: token SUNAT vacío, no se consulta", New Exception("token nulo/vacío"), "")
                Exit Sub
            End If

            ' A new TicketGuiaApiSunat is built for each row with the same token and the company
            ' RUC; the ticket value is what every UPDATE below filters on.
            For Each row As Object In tbl.Tables(0).Rows
                Dim CreaTicket As New TicketGuiaApiSunat(token)
                Dim ruc As String = Declaraciones.RucdeEmpresa
                Dim ticket As String = row("ticket").ToString
                Dim Respuesta As String = CreaTicket.ConsultarEnvio(ruc, ticket)

                ' Respuesta vacia => error de red/timeout: se limpia el mensaje y se
                ' reintenta en la proxima ejecucion (no se marca ningun error).
                If String.IsNullOrWhiteSpace(Respuesta) Then
                    ' code is left as it was, so the row still matches the pending query next
                    ' time.
                    UpdateRegistrosS($"UPDATE tbl_monitor_sunat_gre 
                                  SET mensaje=null
                                  WHERE ticket='{ticket}';")
                    Continue For
                End If

                If Respuesta.Contains("Error HTTP") Then
                    ' SUNAT devolvio un error HTTP (422 ticket invalido, 404 no
                    ' encontrado, 400 solicitud incorrecta, 403 token, 500 interno...).
                    Dim detalle As String = ""
                    Dim esFatal As Boolean = False
                    ' The checks run in the order 422, 404, 400, 403, 500 against the whole
                    ' response text, so the first code found anywhere in it decides; "Error HTTP
                    ' 404", for example, gets the 404 detail and is marked fatal. Any other text
                    ' is kept verbatim as the detail.
                    If Respuesta.Contains("422") Then
                        detalle = "422 - Entidad no procesable (ticket inválido o mal formado)."
                        esFatal = True
                    ElseIf Respuesta.Contains("404") Then
                        detalle = "404 - Ticket no encontrado en SUNAT."
                        esFatal = True
                    ElseIf Respuesta.Contains("400") Then
                        detalle = "400 - Solicitud incorrecta."
                        esFatal = True
                    ElseIf Respuesta.Contains("403") Then
                        detalle = "403 - Token inválido o caducado (se reintenta con token nuevo)."
                    ElseIf Respuesta.Contains("500") Then
                        detalle = "500 - Error interno de SUNAT (se reintenta)."
                    Else
                        detalle = Respuesta
                    End If
                    ' Los errores fatales no se reintentan eternamente: se marcan con
                    ' code "96" (error permanente). Los transitorios (403/500) se dejan
                    ' para reintento.
                    If esFatal Then
                        ' Code 96 is outside the NULL/'NULL'/'98' filter, so the row is never
                        ' polled again.
                        UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET code='96', " &
                                      $"mensaje='Error HTTP: {detalle.Replace("'", "''")}' " &
                                      $"WHERE ticket='{ticket.Replace("'", "''")}';")
                    Else
                        UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET " &
                                      $"mensaje='Error HTTP: {detalle.Replace("'", "''")}' " &
                                      $"WHERE ticket='{ticket.Replace("'", "''")}';")
                    End If
                Else
                    ' Error de red (DNS/timeout/SSL): transitorio, no se marca errado.
                    If Respuesta.StartsWith("Error de red") Then
                        UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET " &
                                      $"mensaje='{Respuesta.Replace("'", "''")}' " &
                                      $"WHERE ticket='{ticket.Replace("'", "''")}';")
                    Else
                        ' Respuesta JSON normal
                        Try
                            ' System.Text.Json matches SuntaResponse's property names
                            ' case-sensitively by default, so the keys must be exactly
                            ' codRespuesta, error, arcCdr and indCdrGenerado; a JSON "null" body
                            ' yields Nothing and only updates the message.
                            Dim respuestaObj = JsonSerializer.Deserialize(Of SuntaResponse)(Respuesta)
                            If respuestaObj Is Nothing Then
                                ' JSON vacío o deserialización nula
                                UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET mensaje='Respuesta SUNAT no interpretable' " &
                                              $"WHERE ticket='{ticket.Replace("'", "''")}'")
                                Continue For
                            End If
                            Dim detalleEstado As String = ""
                            Dim observaciones As String = ""
                            Dim descripCore As String = ""

                            ' codRespuesta is compared as text: "0" and "99" share the CDR branch,
                            ' "98" stays pending, and anything else is stored with a generic
                            ' message.
                            Select Case respuestaObj.codRespuesta
                                Case "0", "99" ' 0/99 = estados terminales
                                    ' indCdrGenerado is a string compared with the number 1, so VB
                                    ' converts it numerically; "1" enters the CDR branch, and
                                    ' non-numeric text throws into the outer catch, which writes
                                    ' code 97.
                                    If respuestaObj.indCdrGenerado = 1 Then
                                        ' Caso exito: CDR disponible
                                        Try
                                            Dim decoder As New Base64Decoder

                                            ' With an empty arcCdr, DecodeBase64ZipToXml returns
                                            ' Nothing and decodedXml.OuterXml throws into the
                                            ' catch below; either way the response is still stored
                                            ' as accepted, only with the fallback message.
                                            Dim decodedXml As XmlDocument = decoder.DecodeBase64ZipToXml(respuestaObj.arcCdr)

                                            Dim appResp = readCRDGuias.ApplicationResponseDeserializer.Deserialize(decodedXml.OuterXml)
                                            Dim docResp = appResp?.DocumentResponse

                                            ' "Aceptada por SUNAT" is used when the CDR has no
                                            ' response description; the document description ends
                                            ' up in the urlQuery column.
                                            detalleEstado = If(docResp?.Response?.Description, "Aceptada por SUNAT")
                                            descripCore = If(docResp?.DocumentReference?.DocumentDescription, "")
                                            ' Notes are concatenated with no separator between
                                            ' them.
                                            If appResp IsNot Nothing AndAlso appResp.Notes IsNot Nothing Then
                                                For Each nota As String In appResp.Notes
                                                    observaciones &= nota
                                                Next
                                            End If

                                        Catch ex As Exception
                                            detalleEstado = "Aceptada por SUNAT (CDR no interpretable)"
                                            EventLogHelper.LogError("ConsultaTicket: CDR aceptado no interpretable", ex, ticket)
                                        End Try

                                        ' Guarda el CDR base64 (zip) para el monitor; si falla el guardado
                                        ' en disco se conserva igualmente el contenido en la tabla.
                                        Dim cdrBase As String = If(respuestaObj.arcCdr, "")
                                        ' The base64 zip itself, not the decoded XML, is saved
                                        ' both to disk and in the Cdr column; a disk failure is
                                        ' only logged, and the UPDATE below still runs.
                                        Try
                                            If cdrBase.Length > 0 Then
                                                Dim cdrDir As String = IO.Path.Combine(Declaraciones.RutaAplicacionDocumentos, "CDR")
                                                IO.Directory.CreateDirectory(cdrDir)
                                                ' El archivo se nombra con serie y correlativo numericos
                                                ' (3 y 8 digitos).
                                                Dim serieNum As String = Val(row("Serie").ToString).ToString.PadLeft(3, "0")
                                                Dim correlativoNum As String = Val(row("Correlativo").ToString).ToString.PadLeft(8, "0")
                                                Dim rucEm As String = If(IsDBNull(row("RucEmisor")), Declaraciones.RucdeEmpresa, row("RucEmisor").ToString)
                                                Dim cdrFile As String = $"R-{rucEm}-09-T{serieNum}-{correlativoNum}.zip"
                                                IO.File.WriteAllBytes(IO.Path.Combine(cdrDir, cdrFile), Convert.FromBase64String(cdrBase))
                                            End If
                                        Catch exCdr As Exception
                                            EventLogHelper.LogError("ConsultaTicket: no se pudo guardar el CDR en disco", exCdr, ticket)
                                        End Try

                                        ' The stored code is codRespuesta, so a CDR received with
                                        ' "99" is saved as code 99, which GuiaAceptadaEnSunat does
                                        ' not count as accepted.
                                        UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET " &
                                                      $"code='{respuestaObj.codRespuesta}', " &
                                                      $"mensaje='{detalleEstado.Replace("'", "''")}', " &
                                                      $"observaciones='{observaciones.Replace("'", "''")}', " &
                                                      $"urlQuery='{descripCore.Replace("'", "''")}', " &
                                                      $"Cdr='{cdrBase.Replace("'", "''")}' " &
                                                      $"WHERE ticket='{ticket.Replace("'", "''")}'")
                                    Else
                                        ' CDR no disponible: puede ser error o rechazo
                                        If respuestaObj.error IsNot Nothing Then
                                            ' codRespuesta itself is stored along with "numError
                                            ' desError", so a "0" response that carries an error
                                            ' block leaves code 0, the value GuiaAceptadaEnSunat
                                            ' and mnuxml_Click read as accepted.
                                            detalleEstado = $"{respuestaObj.error.numError} {respuestaObj.error.desError}"
                                            UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET " &
                                                      $"code='{respuestaObj.codRespuesta}', " &
                                                      $"mensaje='{detalleEstado.Replace("'", "''")}' " &
                                                      $"WHERE ticket='{ticket.Replace("'", "''")}'")

                                        Else
                                            ' Here codRespuesta is compared with the number 0;
                                            ' reaching this line means it is "0" or "99".
                                            If respuestaObj.codRespuesta = 0 Then
                                                ' SUNAT aún no ha generado el CDR: llamada todavía no
                                                ' procesada. NO es un rechazo: se pasa a pendiente (98).
                                                UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET code='98', " &
                                                      "mensaje='En proceso (SUNAT aún no genera el CDR)' " &
                                                      $"WHERE ticket='{ticket.Replace("'", "''")}'")
                                            Else
                                                ' Estado terminal sin CDR ni error: queda en revision
                                                ' manual, sin reintentar.
                                                UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET code='95', " &
                                                      "mensaje='Sin CDR ni error tras consulta (estado terminal; revisar manualmente)' " &
                                                      $"WHERE ticket='{ticket.Replace("'", "''")}'")
                                            End If
                                        End If
                                    End If
                                Case "98"
                                    ' SUNAT 98: ticket todavia en proceso; se conserva con
                                    ' code "98" para reintento.
                                    UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET " &
                                                  $"code='{respuestaObj.codRespuesta}', mensaje='En proceso (SUNAT 98)' " &
                                                  $"WHERE ticket='{ticket.Replace("'", "''")}'")
                                ' Unknown codes are stored as received; since they are not 98, the
                                ' row drops out of the pending query.
                                Case Else
                                    ' Otro código o respuesta desconocida
                                    UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET " &
                                                  $"code='{respuestaObj.codRespuesta}', mensaje='Respuesta desconocida de SUNAT.' " &
                                                  $"WHERE ticket='{ticket.Replace("'", "''")}'")
                            End Select
                        Catch ex As Exception
                            ' Error de deserializacion o JSON ilegible
                            Dim msgErr As String = ex.Message.Replace("'", "''")
                            ' Code 97 also takes the row out of the pending query; the exception
                            ' text has its quotes doubled before being embedded.
                            UpdateRegistrosS("UPDATE tbl_monitor_sunat_gre SET code='97', " &
                                    $"mensaje='Error al interpretar respuesta de SUNAT: {msgErr}' " &
                                    $"WHERE ticket='{ticket.Replace("'", "''")}'")
                            EventLogHelper.LogError("ConsultaTicket: respuesta no interpretable", ex, ticket)
                        End Try
                    End If
                End If
            Next
        Catch ex As Exception
            ' An exception outside the per-row JSON block, such as a failed UPDATE, ends the loop
            ' for this run's remaining tickets.
            EventLogHelper.LogError("ConsultaTicket: error general", ex, "")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error consultando estado de guías: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Decodes base64 straight to UTF-8 XML text without unzipping, unlike Base64Decoder; invalid
    ''' base64 or malformed XML throw to the caller.
    ''' </summary>
    Public Function DecodeBase64ToXml(base64String As String) As XmlDocument
        ' Convertir el base64 a bytes
        Dim bytes As Byte() = Convert.FromBase64String(base64String)

        ' Convertir bytes a string UTF-8
        Dim xml As String = UTF8Encoding.UTF8.GetString(bytes)

        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Return doc
    End Function

    Private Sub mnuxml_Click(sender As Object, e As EventArgs) Handles mnuxml.Click
        ' serie and correlativo are put into the SQL below unquoted, as numbers.
        Dim vserie As String = LstDetalle.SelectedItems(0).Text
        Dim vcorrelativo As String = LstDetalle.SelectedItems.Item(0).SubItems(1).Text
        ' Antes de regenerar se revisa el monitor: si la guia ya fue aceptada
        ' (code 0) o tiene ticket pendiente (code vacio/NULL/98), no se regenera
        ' y se ofrece consultar su estado en SUNAT.
        Dim dtMonitor As DataSet = CargaDS($"SELECT UPPER(TRIM(IFNULL(code,''))) AS code, IFNULL(ticket,'') AS ticket FROM tbl_monitor_sunat_gre WHERE serie={vserie} AND correlativo={vcorrelativo}")
        Dim tieneTicket As Boolean = False
        Dim tieneAceptada As Boolean = False
        Dim tienePendiente As Boolean = False
        ' A guide may have several monitor rows: any accepted row blocks regeneration, and a
        ' pending row blocks it only when some row, not necessarily the same one, holds a ticket.
        For Each dr As DataRow In dtMonitor.Tables(0).Rows
            If dr("ticket").ToString.Trim.Length > 0 Then tieneTicket = True
            Dim vcode As String = dr("code").ToString
            If vcode = "0" Then tieneAceptada = True
            If vcode = "" OrElse vcode = "NULL" OrElse vcode = "98" Then tienePendiente = True
        Next

        If tieneAceptada Then
            ' Code 0: la guia YA fue aceptada por SUNAT, por lo tanto se bloquea
            ' la regeneracion.
            Dim resp As MsgBoxResult = MsgBox("Esta guía YA FUE ACEPTADA por SUNAT, por eso NO se puede regenerar el XML: cambiaría un documento ya aceptado y con número consumido." & vbCrLf & vbCrLf &
                   "Cómo recuperarte, según lo que necesites:" & vbCrLf &
                   "• Descargar el CDR o sincronizar el estado con SUNAT → botón ""Sunat""." & vbCrLf &
                   "• Reimprimir la guía → ""PDF"" o ""Imprimir""." & vbCrLf &
                   "• Si los DATOS están mal → no se corrige regenerando: usa ""Anular"" (baja ante SUNAT) y emite una guía NUEVA corregida." & vbCrLf &
                   "• Si solo tiene OBSERVACIONES (p. ej. 4398 / 4412) → la guía es válida; la observación es informativa." & vbCrLf & vbCrLf &
                   "¿Deseas CONSULTAR el estado y bajar el CDR ahora?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "NANO Invoice")
            If resp = MsgBoxResult.Yes Then
                Try
                    ' PerformClick runs the whole SUNAT handler, which sends every pending zip and
                    ' polls every pending ticket, not only this guide.
                    btncpesunat.PerformClick()
                Catch ex As Exception
                    EventLogHelper.LogError("mnuxml: no se pudo lanzar la consulta SUNAT", ex, Nothing)
                End Try
            End If
            Exit Sub
        ElseIf tieneTicket AndAlso tienePendiente Then
            ' Guia con ticket aun pendiente: no se sabe si SUNAT la acepto, asi
            ' que no se regenera. Primero consultar.
            Dim resp As MsgBoxResult = MsgBox("Esta guía ya fue ENVIADA a SUNAT y su estado está PENDIENTE de confirmar." & vbCrLf & vbCrLf &
                   "NO se regenera ahora: regenerar borraría la traza de una guía que SUNAT podría tener ACEPTADA (quedaría ""roja"" aunque esté informada)." & vbCrLf & vbCrLf &
                   "Primero CONSULTA su CDR con ""Sunat"". Si tras consultar queda RECHAZADA, recién ahí se puede regenerar y reenviar con el mismo número." & vbCrLf & vbCrLf &
                   "¿Consultar su estado ahora?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "NANO Invoice")
            If resp = MsgBoxResult.Yes Then
                Try
                    btncpesunat.PerformClick()
                Catch ex As Exception
                    EventLogHelper.LogError("mnuxml: no se pudo lanzar la consulta SUNAT", ex, Nothing)
                End Try
            End If
            Exit Sub
        End If

        ' The output path passed to MakeFileXMLSignPrint comes from Invocador.Creararchivo applied
        ' to cell 6 of the selected row.
        Dim vrute As String = Invocador.Creararchivo(LstDetalle.SelectedItems.Item(0).SubItems(6).Text, "Documentos", "")
        ' "09" is the same type code that appears in the zip names the SUNAT handler scans for.
        If Invocador.MakeFileXMLSignPrint("09", CInt(vserie), CInt(vcorrelativo), vrute, True) Then
            ' Guía regenerada y firmada: se borra la fila previa del monitor, salvo
            ' la aceptada o la que tiene ticket pendiente.
            Try
                ' The NOT conditions repeat the checks above in SQL, so only rows that are neither
                ' code 0 nor a ticket with code NULL, 'NULL' or '98' are deleted, which removes
                ' rows left at 95, 96 or 97 by ConsultaTicket; a failed delete is only logged.
                BDTools.UpdateRegistrosS($"DELETE FROM tbl_monitor_sunat_gre WHERE serie={vserie} AND correlativo={vcorrelativo} AND IFNULL(code,'') NOT IN ('0') AND NOT (IFNULL(ticket,'')<>'' AND (code IS NULL OR UPPER(TRIM(code)) IN ('NULL','98')))")
            Catch ex As Exception
                EventLogHelper.LogError("mnuxml: no se pudo borrar la fila previa del monitor", ex, $"09 {vserie}-{vcorrelativo}")
            End Try
        Else
            MsgBox("No se pudo regenerar/firmar la guía. No se modificó su estado; revisa el log.",
                   MsgBoxStyle.Exclamation, "NANO Invoice")
        End If
    End Sub

    ''' <summary>
    ''' Needs a selection and an accepted guide; the PDF is generated under RutaAplicacionDocumentos
    ''' with the last argument True, and the file is deleted as soon as PdfGuia returns.
    ''' </summary>
    Private Sub btnPrinter_Click(sender As Object, e As EventArgs) Handles btnPrinter.Click
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        Dim vserie As String = LstDetalle.SelectedItems(0).Text
        Dim vcorrelativo As String = LstDetalle.SelectedItems.Item(0).SubItems(1).Text
        If GuiaAceptadaEnSunat(vserie, vcorrelativo) Then
            Dim pdfFilePath As String = PDFInvocador.PdfGuia(CInt(vserie), CInt(vcorrelativo), Declaraciones.RutaAplicacionDocumentos, True)
            System.IO.File.Delete(pdfFilePath)
        Else
            MsgBox("Este documento no esta aceptado en sunat", MsgBoxStyle.Critical, "NANO Invoice")
        End If
    End Sub

    ''' <summary>
    ''' Pinta el panel de resumen de guías con secciones de indicadores
    ''' (totales, por estado, por motivo y top destinatarios).
    ''' </summary>
    Private Sub PintarResumenGuias()
        ' Solo para gerente
        If Not Edocument.AcesoGerente() Then
            Exit Sub
        End If

        ' Column positions are found by header name, so the summary follows whatever columns the
        ' view returned; a missing column just leaves its section out.
        Try
            Dim pnl As Panel = ResumenHelper.ObtenerOcrearPanelResumen(Me, LstDetalle, 240)
            If pnl Is Nothing Then Exit Sub

            ' Each call tries several candidate header names; a result below 0 means none matched,
            ' and that count is skipped.
            Dim colEstado As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "estado", "Estado")
            Dim colCliente As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "razonsocial", "RazonSocial", "Cliente", "Destinatario")
            Dim colMotivo As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "motivo", "Motivo")

            Dim total As Integer = LstDetalle.Items.Count
            Dim porEstado As New Dictionary(Of String, Integer)
            Dim porMotivo As New Dictionary(Of String, Integer)
            Dim porCliente As New Dictionary(Of String, Integer)

            ' Blank cells are not counted, so the per-status counts can add up to less than the
            ' total.
            For Each item As ListViewItem In LstDetalle.Items
                If colEstado >= 0 AndAlso colEstado < item.SubItems.Count Then
                    Dim est As String = item.SubItems(colEstado).Text.Trim()
                    If est.Length > 0 Then
                        porEstado(est) = If(porEstado.ContainsKey(est), porEstado(est) + 1, 1)
                    End If
                End If
                If colMotivo >= 0 AndAlso colMotivo < item.SubItems.Count Then
                    Dim mot As String = item.SubItems(colMotivo).Text.Trim()
                    If mot.Length > 0 Then
                        porMotivo(mot) = If(porMotivo.ContainsKey(mot), porMotivo(mot) + 1, 1)
                    End If
                End If
                If colCliente >= 0 AndAlso colCliente < item.SubItems.Count Then
                    Dim cli As String = item.SubItems(colCliente).Text.Trim()
                    If cli.Length > 0 Then
                        porCliente(cli) = If(porCliente.ContainsKey(cli), porCliente(cli) + 1, 1)
                    End If
                End If
            Next

            Dim kpis As New List(Of ResumenHelper.Seccion)

            ' --- Bloque 1: totales generales ---
            kpis.Add(New ResumenHelper.Seccion With {
                .Titulo = "Resumen guías",
                .Icono = "📦",
                .Items = New List(Of ResumenHelper.KpiItem) From {
                    New ResumenHelper.KpiItem With {.Etiqueta = "Total guías", .Valor = $"{total:N0}", .Bold = True}
                }
            })

            ' --- Bloque 2: distribución por estado ---
            If porEstado.Count > 0 Then
                Dim seccEstado As New ResumenHelper.Seccion With {.Titulo = "Por estado", .Icono = "🚚"}
                ' Every status is listed, most frequent first; OrderByDescending is stable, so
                ' ties keep the order in which the values first appeared in the list.
                For Each kv As KeyValuePair(Of String, Integer) In porEstado.OrderByDescending(Function(x) x.Value)
                    seccEstado.Items.Add(New ResumenHelper.KpiItem With {.Etiqueta = kv.Key, .Valor = $"{kv.Value:N0}"})
                Next
                kpis.Add(seccEstado)
            End If

            ' --- Bloque 3: motivos de traslado ---
            If porMotivo.Count > 0 Then
                Dim seccMotivo As New ResumenHelper.Seccion With {.Titulo = "Por motivo", .Icono = "📋"}
                Dim cuenta As Integer = 0
                ' Motives keep the top five and destinations the top three; labels longer than 24
                ' characters are cut to their first 24 characters plus "…", so a 30-character name
                ' loses its last 6.
                For Each kv As KeyValuePair(Of String, Integer) In porMotivo.OrderByDescending(Function(x) x.Value)
                    If cuenta >= 5 Then Exit For
                    Dim etiq As String = If(kv.Key.Length > 24, kv.Key.Substring(0, 24) & "…", kv.Key)
                    seccMotivo.Items.Add(New ResumenHelper.KpiItem With {.Etiqueta = etiq, .Valor = $"{kv.Value:N0}"})
                    cuenta += 1
                Next
                kpis.Add(seccMotivo)
            End If

            ' --- Bloque 4: top destinatarios ---
            If porCliente.Count > 0 Then
                Dim seccTop As New ResumenHelper.Seccion With {.Titulo = "Top destinatarios", .Icono = "🏆"}
                Dim cuenta As Integer = 0
                ' Same ranking as the motives, limited to three, with "guías" appended to each
                ' count.
                For Each kv As KeyValuePair(Of String, Integer) In porCliente.OrderByDescending(Function(x) x.Value)
                    If cuenta >= 3 Then Exit For
                    Dim etiq As String = If(kv.Key.Length > 24, kv.Key.Substring(0, 24) & "…", kv.Key)
                    seccTop.Items.Add(New ResumenHelper.KpiItem With {.Etiqueta = etiq, .Valor = $"{kv.Value:N0} guías"})
                    cuenta += 1
                Next
                kpis.Add(seccTop)
            End If

            ResumenHelper.PintarDashboard(pnl, kpis)
        Catch ex As Exception
            EventLogHelper.LogError("RegistrodeGuias.PintarResumen", ex, Nothing)
        End Try
    End Sub



    ''' <summary>
    ''' Turns a base64 zip, such as the CDR in a SUNAT response, into an XmlDocument by reading only
    ''' the first entry. Empty or whitespace input returns Nothing; invalid base64, a non-zip
    ''' payload or an empty archive throw to the caller.
    ''' </summary>
    Public Class Base64Decoder

        Public Function DecodeBase64ZipToXml(base64String As String) As XmlDocument
            If base64String.Trim.Length > 0 Then
                Dim zipBytes As Byte() = System.Convert.FromBase64String(base64String)

                Using zipStream As New System.IO.MemoryStream(zipBytes)
                    Using zf As Ionic.Utils.Zip.ZipFile = Ionic.Utils.Zip.ZipFile.Read(zipStream)
                        ' Asumimos que está el XML dentro, tomamos el primer archivo
                        Dim entry = zf.First()
                        ' The entry is extracted into memory and the position is reset to 0 so the
                        ' reader starts at the beginning; without the reset ReadToEnd would return
                        ' nothing.
                        Using outStream As System.IO.Stream = New System.IO.MemoryStream()
                            entry.Extract(outStream)
                            outStream.Position = 0

                            Using reader As New System.IO.StreamReader(outStream, System.Text.Encoding.UTF8)
                                Dim xmlString As String = reader.ReadToEnd()
                                Dim doc As New XmlDocument()
                                doc.LoadXml(xmlString)
                                Return doc
                            End Using
                        End Using
                    End Using
                End Using
            End If
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Maps the snake_case keys of the token response; CreaToken reads only AccessToken.
    ''' </summary>
    Public Class TokenResponse
        <Text.Json.Serialization.JsonPropertyName("access_token")>
        Public Property AccessToken As String

        <Text.Json.Serialization.JsonPropertyName("token_type")>
        Public Property TokenType As String

        <Text.Json.Serialization.JsonPropertyName("expires_in")>
        Public Property ExpiresIn As Integer
    End Class

    ''' <summary>
    ''' Every property is a string, so a JSON number in any of them makes Deserialize throw, which
    ''' ConsultaTicket records as code 97.
    ''' </summary>
    Public Class SuntaResponse
        Public Property codRespuesta As String
        Public Property [error] As ErrorDetalle
        Public Property arcCdr As String
        Public Property indCdrGenerado As String
    End Class

    ''' <summary>
    ''' SUNAT's error number and description; ConsultaTicket joins them with a space as the stored
    ''' message.
    ''' </summary>
    Public Class ErrorDetalle
        Public Property numError As String
        Public Property desError As String
    End Class

    ''' <summary>
    ''' The button stays disabled for the whole run and is restored in Finally, including after the
    ''' early exit when no token comes back, so a second click cannot start an overlapping run.
    ''' </summary>
    Private Async Sub btlcpesunat_Click(sender As Object, e As EventArgs) Handles btncpesunat.Click
        ' Desactivar botón y mostrar ícono de espera
        btncpesunat.Enabled = False
        Dim barra As ToolStrip = btncpesunat.GetCurrentParent()
        Dim originalText As String = btncpesunat.Text

        Try
            btncpesunat.Text = "⏳ Conectando con SUNAT..."
            Main.LblMensaje.Text = "Solicitando token a SUNAT GRE..."
            ' Await keeps the UI responsive only during the token request; the sends and ticket
            ' queries below run synchronously on the UI thread.
            Dim token As String = Await CreaToken()

            If String.IsNullOrWhiteSpace(token) Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo obtener el token de SUNAT GRE. Verifica las credenciales en tbl_api_gre.", MessageBoxEffects.MessageType.ErrorType)
                Exit Sub
            End If

            ' Enviar guías pendientes a SUNAT (archivos ZIP de guías que tienen "-09-" en el nombre)
            Dim documentosPath As String = Declaraciones.RutaAplicacionDocumentos
            ' Every zip under the documents folder or its subfolders (except the CDR subfolder)
            ' whose name contains "-09-" is treated as pending. A file is deleted only after
            ' SendGuia returns True, so failed and skipped files are sent again on the next run.
            Dim cdrDirPend As String = IO.Path.GetFullPath(IO.Path.Combine(documentosPath, "CDR"))
            ' A zip in any subfolder, such as Documentos\X\RUC-09-T001-45.zip, is included; only
            ' files directly inside the CDR folder are excluded, comparing full paths
            ' case-insensitively.
            Dim filesGuia As String() = IO.Directory.GetFiles(documentosPath, "*-09-*.zip", IO.SearchOption.AllDirectories).
                Where(Function(f) Not String.Equals(IO.Path.GetFullPath(IO.Path.GetDirectoryName(f)), cdrDirPend, StringComparison.OrdinalIgnoreCase)).ToArray()
            Dim totalGuias As Integer = filesGuia.Length
            Dim contEnviadas As Integer = 0
            Dim contFallidas As Integer = 0
            Dim contSaltadas As Integer = 0

            ' With no files the loop is skipped, but tickets are still polled.
            If totalGuias = 0 Then Main.LblMensaje.Text = "Sin guías pendientes — consultando estado de tickets..."

            For Each archivo In filesGuia
                Try
                    ' Indicar progreso al usuario
                    btncpesunat.Text = $"📤 Enviando {contEnviadas + contFallidas + 1}/{totalGuias}..."
                    Main.LblMensaje.Text = $"Enviando guía: {IO.Path.GetFileName(archivo)}"
                    ' DoEvents lets the button text and the label repaint between files, because
                    ' the loop blocks the UI thread.
                    My.Application.DoEvents()

                    ' Parsear nombre: {RUC}-09-{prefix}{serie}-{numero}
                    Dim partes As String() = IO.Path.GetFileNameWithoutExtension(archivo).Split("-"c)
                    ' "RUC-09-T001-45" splits into RUC, 09, T001 and 45; names with fewer than
                    ' four parts are logged and skipped, and any parts beyond the fourth are
                    ' ignored.
                    If partes.Length < 4 Then
                        EventLogHelper.LogError("btncpesunat: filename con formato inesperado", New Exception("Nombre no cumple {RUC}-09-{prefix}{serie}-{numero}"), archivo)
                        contSaltadas += 1
                        Continue For
                    End If
                    ' Letters are stripped from the third part, so T001 becomes 001 and parses as
                    ' 1; if either number fails to parse, the file is kept and skipped. Skipped
                    ' files do not advance the progress counter.
                    Dim serieLimpia As String = System.Text.RegularExpressions.Regex.Replace(partes(2), "[a-zA-Z]", "")
                    Dim serieNumero As Integer
                    Dim correlativo As Integer
                    If Not Integer.TryParse(serieLimpia, serieNumero) OrElse
                       Not Integer.TryParse(partes(3), correlativo) Then
                        EventLogHelper.LogError("btncpesunat: serie/correlativo no parseables",
                            New Exception($"serie='{partes(2)}', correlativo='{partes(3)}'"), archivo)
                        contSaltadas += 1
                        Continue For
                    End If

                    Dim envio As New SendGuiasApiSunat()
                    ' Only a True from SendGuia deletes the zip; a failed delete is logged but
                    ' still counted as sent, and the zip stays for the next run.
                    If envio.SendGuia(token, serieNumero, correlativo, archivo) Then
                        Try
                            IO.File.Delete(archivo)
                        Catch ex As Exception
                            EventLogHelper.LogError("btncpesunat: error al borrar ZIP enviado", ex, archivo)
                        End Try
                        contEnviadas += 1
                    Else
                        EventLogHelper.LogError("btncpesunat: SUNAT rechazó el envío", New Exception("SendGuia devolvió False"), archivo)
                        contFallidas += 1
                    End If
                Catch ex As Exception
                    contFallidas += 1
                    EventLogHelper.LogError("btncpesunat: error procesando ZIP", ex, archivo)
                End Try
            Next

            ' Consultar estado de tickets pendientes (avisando al usuario que puede demorar)
            btncpesunat.Text = "🔍 Consultando estado de tickets..."
            Main.LblMensaje.Text = "Consultando estado de tickets pendientes..."
            ' Polling runs even when every send failed and reuses the same token.
            Call ConsultaTicket(token)

            ' Mensaje resumen al usuario
            Dim mensaje As String = $"Guías enviadas: {contEnviadas}, fallidas: {contFallidas}, ignoradas: {contSaltadas}."
            ' Warning when anything failed or was skipped, success otherwise; ConsultaTicket's own
            ' results are not counted here.
            Dim msgType As MessageBoxEffects.MessageType = If(contFallidas > 0 OrElse contSaltadas > 0,
                                                              MessageBoxEffects.MessageType.WarningType,
                                                              MessageBoxEffects.MessageType.SuccessType)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, mensaje, msgType)


        Catch ex As Exception
            EventLogHelper.LogError("btncpesunat: error general", ex, "")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error en envío a SUNAT: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        Finally
            ' Restaurar UI
            btncpesunat.Text = originalText
            btncpesunat.Enabled = True
        End Try

    End Sub


    ''' <summary>
    ''' Returns the access token, or Nothing when no JSON comes back or anything throws; the error
    ''' is logged.
    ''' </summary>
    Private Async Function CreaToken() As Task(Of String)
        Try
            ' Primero credenciales GRE de tbl_api_gre; si no hubiera, se usa
            ' tbl_monitor_sunat_api_gre.
            Dim clientId, clientSecret, usuGRE, passGRE As String
            Dim tabla As DataSet = CargaDS("SELECT clientId, clientSecret, usersunat, passunat FROM tbl_api_gre WHERE id=1")
            ' Falls back to tbl_monitor_sunat_api_gre when the first table returns no row or a
            ' blank clientId.
            If tabla Is Nothing OrElse tabla.Tables(0).Rows.Count = 0 OrElse String.IsNullOrWhiteSpace(tabla.Tables(0).Rows(0)("clientId").ToString()) Then
                ' Respeta instalaciones previas (versiones anteriores)
                tabla = CargaDS("SELECT clientId, clientSecret, usersunat, passunat FROM tbl_monitor_sunat_api_gre WHERE id=1")
            End If

            ' Credentials are read only when exactly one row came back; otherwise the four
            ' variables stay Nothing and are still passed to GetTokenApiSunat.
            If tabla IsNot Nothing AndAlso tabla.Tables(0).Rows.Count = 1 Then
                clientId = tabla.Tables(0).Rows(0)("clientId").ToString()
                clientSecret = tabla.Tables(0).Rows(0)("clientSecret").ToString()
                ' The user name is the company RUC followed by usersunat; the password is used as
                ' stored.
                usuGRE = $"{Declaraciones.RucdeEmpresa}{tabla.Tables(0).Rows(0)("usersunat").ToString}"
                passGRE = $"{tabla.Tables(0).Rows(0)("passunat").ToString}"
            End If
            If tabla IsNot Nothing Then tabla.Dispose()

            Dim ApiToken As New GetTokenApiSunat(clientId, clientSecret, usuGRE, passGRE)
            Dim json As String = Await ApiToken.GetTokenAsync()
            Dim token As String

            ' Verificar si el json es válido y deserializarlo
            If Not String.IsNullOrEmpty(json) Then
                Dim jsonTexto As String = json
                ' JSON without access_token gives Nothing, which the caller reports as a
                ' credentials problem; a literal "null" body makes respToken Nothing, and the next
                ' line throws into the catch, which also returns Nothing.
                Dim respToken As TokenResponse = JsonSerializer.Deserialize(Of TokenResponse)(jsonTexto)
                token = respToken.AccessToken
            Else
                token = Nothing
            End If

            Return token
        Catch ex As Exception
            EventLogHelper.LogError("CreaToken: error obteniendo token GRE", ex, Declaraciones.RucdeEmpresa)
            Return Nothing
        End Try
    End Function

End Class
