' Shows the details of one purchase order for approval review. The constructor stores the order id
' and number, then fills a header of labels, an approval-flow grid, an action-history grid and a
' document list, each from its own loader. All loaders read the two shared fields, open their own
' MySQL connection or call AprobacionHelper, and catch their own errors, logging them and posting
' a message to the main form's status label. Switching tabs reruns the matching loader, and
' double-clicking a document opens its stored path. Grid and list layout is set in the Load
' handler, which runs after the constructor has already loaded data.
Imports MySql.Data.MySqlClient

Public Class frmDetallesAprobacion
    Private idOC As Integer
    ''' <summary>
    ''' Display number used in the title and as context for the error log. It is not used in any
    ''' query.
    ''' </summary>
    Private numeroOC As String

    ''' <summary>
    ''' InitializeComponent must run first so the labels, grids and list exist before CargarDetalles
    ''' writes to them. Both fields must be assigned before that call because every loader reads
    ''' them.
    ''' </summary>
    Public Sub New(ordenCompraId As Integer, numOC As String)
        InitializeComponent()
        idOC = ordenCompraId
        numeroOC = numOC
        CargarDetalles()
    End Sub

    Private Sub CargarDetalles()
        ' Each loader traps and reports its own exceptions, so a failure in one does not stop the
        ' later ones. This outer Catch, reported as an error rather than a warning, only sees what
        ' escapes them, such as a failure setting the title.
        Try
            ' Configurar título
            lblTitulo.Text = $"ORDEN DE COMPRA: {numeroOC}"

            ' Cargar datos
            CargarInformacionOC()
            CargarFlujoAprobacion()
            CargarHistorial()
            CargarDocumentos()

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar detalles de aprobación", ex, numeroOC)
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al cargar detalles: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub CargarInformacionOC()
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()
                Dim sql As String = "
                    SELECT 
                        numero_oc,
                        estado,
                        tipo_compra,
                        total,
                        usuario_creacion,
                        fecha_creacion
                    FROM tbl_oc_ordenes_compra 
                    WHERE id_oc = @id_oc"

                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@id_oc", idOC)
                    Using reader As MySqlDataReader = cmd.ExecuteReader()
                        ' Only the first row is read. If no order matches, the labels keep their
                        ' designer values.
                        If reader.Read() Then
                            lblEstadoValor.Text = reader("estado").ToString()
                            lblTipoValor.Text = reader("tipo_compra").ToString()
                            ' C2 formats with the current culture's currency symbol and two
                            ' decimals, so a total of 1500.5 shows as $1,500.50 under en-US. A
                            ' NULL total makes Convert.ToDecimal throw, which the Catch reports as
                            ' a warning.
                            lblMontoValor.Text = Convert.ToDecimal(reader("total")).ToString("C2")
                            lblSolicitanteValor.Text = reader("usuario_creacion").ToString()

                            ' Colorear estado
                            Select Case reader("estado").ToString().ToUpper()
                                ' The comparison is on the uppercased text, so stored casing does
                                ' not matter. These are feminine order states, unlike the
                                ' masculine step states coloured in the flow grid.
                                Case "APROBADA"
                                    lblEstadoValor.ForeColor = Color.Green
                                Case "RECHAZADA"
                                    lblEstadoValor.ForeColor = Color.Red
                                Case "PENDIENTE_APROBACION"
                                    lblEstadoValor.ForeColor = Color.Orange
                                Case Else
                                    lblEstadoValor.ForeColor = Color.Black
                            End Select
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar información de OC", ex, $"id_oc={idOC}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al cargar información OC: {ex.Message}", MessageBoxEffects.MessageType.Warning)
        End Try
    End Sub

    Private Sub CargarFlujoAprobacion()
        Try
            ' Usar AprobacionHelper para obtener datos
            Dim dtFlujo As DataTable = AprobacionHelper.ObtenerHistorialAprobacionesOC(idOC)

            ' Clearing first lets this method run again on a tab change without duplicating rows.
            ' A Nothing or empty table leaves the grid empty.
            dgvFlujoAprobacion.Rows.Clear()

            ' Procesar cada fila
            If dtFlujo IsNot Nothing AndAlso dtFlujo.Rows.Count > 0 Then
                For Each row As DataRow In dtFlujo.Rows
                    Dim nivel As String = ObtenerValorSeguro(row, "nivel_aprobacion")
                    Dim aprobador As String = ObtenerValorSeguro(row, "usuario_aprobador")
                    Dim rol As String = ObtenerValorSeguro(row, "rol_aprobador")
                    Dim estado As String = ObtenerValorSeguro(row, "estado_aprobacion")
                    Dim fechaAsignado As String = ""
                    ' Dates are checked here rather than through ObtenerValorSeguro because they
                    ' need parsing. A missing column or NULL gives an empty cell; otherwise the
                    ' value is shown as day/month/year with a 24-hour time.
                    If row.Table.Columns.Contains("fecha_asignacion") AndAlso Not row.IsNull("fecha_asignacion") Then
                        fechaAsignado = Convert.ToDateTime(row("fecha_asignacion")).ToString("dd/MM/yyyy HH:mm")
                    End If

                    Dim fechaAprobado As String = ""
                    If row.Table.Columns.Contains("fecha_aprobacion") AndAlso Not row.IsNull("fecha_aprobacion") Then
                        fechaAprobado = Convert.ToDateTime(row("fecha_aprobacion")).ToString("dd/MM/yyyy HH:mm")
                    End If

                    Dim comentarios As String = ObtenerValorSeguro(row, "comentarios")

                    ' Agregar fila al DataGridView
                    dgvFlujoAprobacion.Rows.Add(nivel, aprobador, rol, estado, fechaAsignado, fechaAprobado, comentarios)
                Next
            End If

            ' Aplicar colores después de agregar las filas
            For Each row As DataGridViewRow In dgvFlujoAprobacion.Rows
                ' Colouring is a second pass that reads back the colEstado cell, so it relies on
                ' that column being the fourth, matching the position of estado in Rows.Add above.
                ' Rows with any other state keep the default style.
                If row.Cells("colEstado").Value IsNot Nothing Then
                    Dim estado As String = row.Cells("colEstado").Value.ToString()

                    Select Case estado.ToUpper()
                        Case "APROBADO"
                            row.DefaultCellStyle.BackColor = Color.FromArgb(220, 255, 220) ' Verde claro
                            row.DefaultCellStyle.ForeColor = Color.DarkGreen
                        Case "RECHAZADO"
                            row.DefaultCellStyle.BackColor = Color.FromArgb(255, 220, 220) ' Rojo claro
                            row.DefaultCellStyle.ForeColor = Color.DarkRed
                        Case "PENDIENTE"
                            row.DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 200) ' Amarillo claro
                            row.DefaultCellStyle.ForeColor = Color.DarkOrange
                    End Select
                End If
            Next

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar flujo de aprobación", ex, $"id_oc={idOC}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al cargar flujo de aprobación: {ex.Message}", MessageBoxEffects.MessageType.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the column's text, or an empty string when the column is absent, the value is
    ''' DBNull, or reading it throws, so callers never get Nothing.
    ''' </summary>
    Private Function ObtenerValorSeguro(row As DataRow, nombreColumna As String) As String
        Try
            If row.Table.Columns.Contains(nombreColumna) AndAlso Not row.IsNull(nombreColumna) Then
                Return row(nombreColumna).ToString()
            Else
                Return ""
            End If
        Catch
            Return ""
        End Try
    End Function

    Private Sub CargarHistorial()
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()
                Dim sql As String = "
                    SELECT 
                        ha.fecha_accion,
                        ha.usuario_accion,
                        ha.detalles_adicionales,
                        ha.ip_usuario
                    FROM tbl_oc_aprobaciones_historial ha
                    WHERE ha.id_oc = @id_oc
                    ORDER BY ha.fecha_accion DESC"

                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@id_oc", idOC)

                    Using adapter As New MySqlDataAdapter(cmd)
                        Dim dt As New DataTable()
                        adapter.Fill(dt)

                        ' The whole result is loaded into the DataTable before the grid is
                        ' cleared, so a query failure leaves the previous rows in place.
                        dgvHistorial.Rows.Clear()

                        For Each row As DataRow In dt.Rows
                            ' Rows arrive newest first because of the ORDER BY. A NULL
                            ' fecha_accion makes Convert.ToDateTime throw; the Catch then logs and
                            ' warns, and rows added before it stay in the grid.
                            dgvHistorial.Rows.Add(
                            Convert.ToDateTime(row("fecha_accion")).ToString("dd/MM/yyyy HH:mm"),
                            row("usuario_accion"),
                            row("detalles_adicionales"),
                            row("ip_usuario")
                        )
                        Next
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar historial de aprobación", ex, $"id_oc={idOC}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al cargar historial: {ex.Message}", MessageBoxEffects.MessageType.Warning)
        End Try
    End Sub

    Private Sub CargarDocumentos()
        Try
            ' Limpiar ListView
            lstDocumentos.Items.Clear()

            ' Verificar si hay documentos y cargarlos
            Dim hayDocumentos As Boolean = VerificarSiHayDocumentos()

            ' The list is cleared first so repeat calls from tab changes start fresh. Placeholder
            ' items are added without a Tag, which the double-click handler skips.
            If hayDocumentos Then
                ' Cargar documentos reales desde BD
                CargarDocumentosDesdeBD()
            Else
                ' Mostrar mensaje informativo
                Dim item As New ListViewItem("No hay documentos adjuntos")
                item.ForeColor = Color.Gray
                item.Font = New Font(lstDocumentos.Font, FontStyle.Italic)
                lstDocumentos.Items.Add(item)
            End If

        Catch ex As Exception
            ' This Catch also receives the exception rethrown by CargarDocumentosDesdeBD. A
            ' database failure there is therefore logged twice and shown as this grey italic
            ' placeholder after any documents already added.
            EventLogHelper.LogError("Error al cargar documentos de aprobación", ex, $"id_oc={idOC}")
            Dim item As New ListViewItem("Sistema de documentos no disponible")
            item.ForeColor = Color.Gray
            item.Font = New Font(lstDocumentos.Font, FontStyle.Italic)
            lstDocumentos.Items.Add(item)
        End Try
    End Sub

    Private Function VerificarSiHayDocumentos() As Boolean
        ' Siempre retorna False porque no hay sistema de documentos implementado
        Return False
    End Function

    Private Sub CargarDocumentosDesdeBD()
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()
                Dim sql As String = "
                    SELECT 
                        nombre_documento,
                        tipo_documento,
                        fecha_subida,
                        tamaño,
                        ruta_archivo
                    FROM tbl_oc_documentos 
                    WHERE id_oc = @id_oc
                    ORDER BY fecha_subida DESC"

                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@id_oc", idOC)

                    Using reader As MySqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' Each row becomes a list item with the name as text, then type,
                            ' upload date as day/month/year, and size as sub-items. The file path
                            ' goes in Tag for the double-click handler.
                            Dim item As New ListViewItem(reader("nombre_documento").ToString())
                            item.SubItems.Add(reader("tipo_documento").ToString())
                            item.SubItems.Add(Convert.ToDateTime(reader("fecha_subida")).ToString("dd/MM/yyyy"))
                            item.SubItems.Add(reader("tamaño").ToString())
                            item.Tag = reader("ruta_archivo").ToString()

                            lstDocumentos.Items.Add(item)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar documentos desde BD", ex, $"id_oc={idOC}")
            ' The original exception is wrapped in a new one that carries only its message text,
            ' and the caller's Catch turns it into the placeholder item.
            Throw New Exception($"Error al cargar documentos: {ex.Message}")
        End Try
    End Sub

    Private Sub BtnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only the three data tabs reload. The header labels from CargarInformacionOC are loaded once
    ''' in the constructor and are not refreshed here.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabControl.SelectedIndexChanged
        ' Recargar datos según la pestaña seleccionada
        If tabControl.SelectedTab Is tabFlujo Then
            CargarFlujoAprobacion()
        ElseIf tabControl.SelectedTab Is tabHistorial Then
            CargarHistorial()
        ElseIf tabControl.SelectedTab Is tabDocumentos Then
            CargarDocumentos()
        End If
    End Sub

    Private Sub LstDocumentos_DoubleClick(sender As Object, e As EventArgs) Handles lstDocumentos.DoubleClick
        If lstDocumentos.SelectedItems.Count > 0 Then
            Dim item As ListViewItem = lstDocumentos.SelectedItems(0)
            ' Items without a path, such as the placeholders, are ignored.
            If item.Tag IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.Tag.ToString()) Then
                Try
                    ' The built-in PDF viewer is used only when the path ends in .pdf in any
                    ' letter case and the file exists. Everything else, including a missing PDF,
                    ' goes to the shell; a failure there is caught, logged with the path and shown
                    ' as a warning.
                    Dim rutaArchivo As String = item.Tag.ToString()

                    ' Si es un PDF, abrirlo en el visor de PDFs
                    If rutaArchivo.ToLower().EndsWith(".pdf") AndAlso System.IO.File.Exists(rutaArchivo) Then
                        FormReportPDFViewer.MostrarPDF(rutaArchivo, item.Text, My.Forms.Main.DockPanel)
                    Else
                        ' Para otros tipos de archivo, abrir con programa asociado
                        System.Diagnostics.Process.Start(New ProcessStartInfo(rutaArchivo) With {.UseShellExecute = True})
                    End If
                Catch ex As Exception
                    EventLogHelper.LogError("Error al abrir documento de OC", ex, item.Tag.ToString())
                    MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"No se pudo abrir el documento: {ex.Message}", MessageBoxEffects.MessageType.Warning)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Load fires after the constructor has already filled the controls, so these settings are
    ''' applied to controls that may already hold rows.
    ''' </summary>
    Private Sub FrmDetallesAprobacion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Configurar DataGridViews
        ConfigurarDataGridViews()

        ' Configurar ListView
        ConfigurarListView()
    End Sub

    Private Sub ConfigurarDataGridViews()
        ' Configurar DataGridView de flujo de aprobación
        With dgvFlujoAprobacion
            ' Both grids get the same settings: read-only, full-row selection and columns
            ' stretched to fill the width. Their contents change only through the loaders.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End With

        ' Configurar DataGridView de historial
        With dgvHistorial
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End With
    End Sub

    Private Sub ConfigurarListView()
        ' Configurar ListView de documentos
        With lstDocumentos
            .View = View.Details
            .FullRowSelect = True
            .GridLines = True
            ' Columns are cleared and rebuilt after the constructor has added items. The four
            ' headers match the order in which CargarDocumentosDesdeBD adds the text and its three
            ' sub-items.
            .Columns.Clear()
            .Columns.Add("Nombre Documento", 250)
            .Columns.Add("Tipo", 80)
            .Columns.Add("Fecha", 100)
            .Columns.Add("Tamaño", 80)
        End With
    End Sub

    Private Sub FrmDetallesAprobacion_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub
End Class
