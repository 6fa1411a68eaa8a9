Imports WeifenLuo.WinFormsUI.Docking
Imports MySql.Data.MySqlClient

''' <summary>
''' Jarvis avisa: qué satélites (boletas y facturas) necesitan atención y cuándo, de
''' forma proactiva, sin obligar a buscarlo. Agrupa los pendientes del
''' <see cref="MonitorSunat"/> (errores/rechazos, pendientes de envío a SUNAT y bajas
''' en trámite) en una tabla dentro del dock, por fecha de emisión de la más reciente
''' a la más antigua. Solo informa, no modifica. Un doble clic o el botón abre el
''' Monitor SUNAT de ese comprobante.
''' </summary>
Public Class PanelAlertas
    Inherits DockContent

    Private ReadOnly lstAlertas As ListView
    Private ReadOnly lblResumen As Label
    Private ReadOnly lblActualizado As Label

    Private _viejosFuera As Integer = 0 ' pendientes más viejos no listados (se muestran en el Monitor)
    Private _diasVentana As Integer = 30 ' ventana con la que se listaron los pendientes
    Private _ultimoDockGuardado As Integer = -999 ' última posición guardada, para no repetir INSERTs gratuitos

    ' Indicadores (más altos subiendo al monitor): 🟠 naranja = bajas, 🟡 amarillo = pendientes,
    ' 🔴 rojo = rechazados/errores
    Private Shared ReadOnly Navy As Color = Color.FromArgb(44, 62, 80)
    Private Shared ReadOnly Rojo As Color = Color.FromArgb(192, 57, 43)
    Private Shared ReadOnly Ambar As Color = Color.FromArgb(230, 145, 30)
    Private Shared ReadOnly Naranja As Color = Color.FromArgb(211, 84, 0)

    Public Sub New()
        Me.Text = "Alertas"
        Me.TabText = "⚠ Alertas"
        Me.CloseButton = True
        Me.CloseButtonVisible = True
        Me.DockAreas = DockAreas.Float Or DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.Document
        Me.ShowHint = DockState.DockRight
        Me.ClientSize = New Size(340, 600)
        Me.BackColor = Color.White
        Me.Font = New Font("Segoe UI", 9)

        ' Cabecera (patrón del Monitor SUNAT)
        Dim pnlCab As New Panel() With {.Dock = DockStyle.Top, .Height = 62, .BackColor = Navy}
        Dim lblTitulo As New Label() With {
            .Text = "Alertas y pendientes",
            .Font = New Font("Segoe UI Semibold", 13, FontStyle.Bold),
            .ForeColor = Color.White, .AutoSize = False,
            .Dock = DockStyle.Top, .Height = 34,
            .Padding = New Padding(14, 8, 8, 0), .TextAlign = ContentAlignment.MiddleLeft}
        lblActualizado = New Label() With {
            .Text = "", .ForeColor = Color.FromArgb(200, 210, 225),
            .Font = New Font("Segoe UI", 8), .AutoSize = False,
            .Dock = DockStyle.Fill,
            .Padding = New Padding(15, 0, 8, 6), .TextAlign = ContentAlignment.TopLeft}
        pnlCab.Controls.Add(lblActualizado)
        ' Docking is laid out from the last control added to the first. The title is added last so
        ' it takes the top, and the timestamp label fills the space below it.
        pnlCab.Controls.Add(lblTitulo)

        ' Resumen compacto por categoría
        lblResumen = New Label() With {
            .Dock = DockStyle.Top, .Height = 46, .AutoSize = False,
            .Font = New Font("Segoe UI Semibold", 9.5F), .ForeColor = Navy,
            .BackColor = Color.FromArgb(245, 247, 250),
            .Padding = New Padding(12, 6, 12, 6), .TextAlign = ContentAlignment.MiddleLeft}

        ' Lista de pendientes (Detalle de Windows; doble clic abre el Monitor)
        lstAlertas = New ListView() With {
            .Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
            .MultiSelect = False, .HideSelection = False, .GridLines = False,
            .Font = New Font("Segoe UI", 8.5F), .BorderStyle = BorderStyle.None,
            .OwnerDraw = False}
        lstAlertas.Columns.Add("", 26)
        lstAlertas.Columns.Add("Documento", 96)
        lstAlertas.Columns.Add("Fecha", 66)
        lstAlertas.Columns.Add("Detalle", 140)
        AddHandler lstAlertas.DoubleClick, AddressOf AbrirMonitor

        ' Pie con acciones
        Dim pnlPie As New Panel() With {.Dock = DockStyle.Bottom, .Height = 44, .BackColor = Color.FromArgb(245, 247, 250)}
        Dim btnMonitor As New Button() With {
            .Text = "Abrir Monitor SUNAT", .Dock = DockStyle.Left, .Width = 180,
            .FlatStyle = FlatStyle.Flat, .BackColor = Navy, .ForeColor = Color.White,
            .Font = New Font("Segoe UI Semibold", 9), .Cursor = Cursors.Hand}
        btnMonitor.FlatAppearance.BorderSize = 0
        AddHandler btnMonitor.Click, AddressOf AbrirMonitor
        Dim btnRefrescar As New Button() With {
            .Text = "↻ Actualizar", .Dock = DockStyle.Right, .Width = 110,
            .FlatStyle = FlatStyle.Flat, .BackColor = Color.White, .ForeColor = Navy,
            .Font = New Font("Segoe UI", 9), .Cursor = Cursors.Hand}
        btnRefrescar.FlatAppearance.BorderColor = Color.FromArgb(210, 216, 224)
        ' Wrapped in a lambda because CargarAlertas does not take the event handler's parameters.
        AddHandler btnRefrescar.Click, Sub() CargarAlertas()
        Dim pnlFill As New Panel() With {.Dock = DockStyle.Fill}
        pnlPie.Controls.Add(pnlFill)
        pnlPie.Controls.Add(btnRefrescar)
        ' The left and right buttons are laid out before pnlFill, which takes only the space left
        ' between them.
        pnlPie.Controls.Add(btnMonitor)

        Me.Controls.Add(lstAlertas)  ' Fill
        Me.Controls.Add(lblResumen)  ' Top
        ' The header is added after the summary so it docks above it. The list is added first so
        ' it takes only the space left over.
        Me.Controls.Add(pnlCab)      ' Top (extremo al tope)
        Me.Controls.Add(pnlPie)      ' Bottom

        ' Cargar al abrirse, después de que la conexión esté lista
        AddHandler Me.Shown, Sub() CargarAlertas()
    End Sub

    ''' <summary>Días hacia atrás que cubre la grilla. "0" = sin límite. Refleja el mismo
    ''' parámetro (ALERTAS_DIAS) y mismo default (30) que el <see cref="MonitorSunat"/>.</summary>
    Private Function DiasVentana() As Integer
        Try
            Dim idEmpresa As String = Conexion.BuscarDato("SELECT id FROM tbl_empresa LIMIT 1", 0)
            Dim v As String = ExtensionesEmpresaRepository.GetValor(idEmpresa, "ALERTAS_DIAS")
            Dim n As Integer
            If Not String.IsNullOrWhiteSpace(v) AndAlso Integer.TryParse(v.Trim(), n) AndAlso n >= 0 Then
                ' Zero means no limit, so it becomes 36500 days (about 100 years) and the same
                ' "CURDATE() - INTERVAL n DAY" filter still works without a separate query.
                Return If(n = 0, 36500, n)
            End If
        Catch
        End Try
        ' Empty, non-numeric or negative values and any lookup error all fall back to the 30-day
        ' default.
        Return 30
    End Function

    ''' <summary>Consolida y muestra los pendientes, los más recientes primero, con escalón
    ''' visual mediante color. Tolerante a tablas inexistentes: deja el panel vacío.</summary>
    Public Sub CargarAlertas()
        Dim nErrores As Integer = 0, nPend As Integer = 0, nBajas As Integer = 0
        Try
            lstAlertas.BeginUpdate()
            lstAlertas.Items.Clear()

            ' ==== Nivel 0: esquema de BD con migraciones fallidas (el mas critico) ====
            ' Si arranco con columnas/tablas que faltan, SP, emision y monitor van a fallar
            ' en silencio. Arriba de todo, aunque la situacion no sea "documental".
            If Not String.IsNullOrEmpty(SincronizadorEsquema.UltimoEstado) Then
                Dim iEsq As New ListViewItem("●") With {.UseItemStyleForSubItems = True}
                Select Case SincronizadorEsquema.UltimoNivel
                    Case 2 : iEsq.ForeColor = Rojo
                    Case 1 : iEsq.ForeColor = Navy
                    ' Any level other than 1 or 2 is shown in green.
                    Case Else : iEsq.ForeColor = Color.FromArgb(39, 174, 96)
                End Select
                iEsq.SubItems.Add("Esquema")
                ' An unset instant compares equal to the default Date, so the time cell is left
                ' blank.
                iEsq.SubItems.Add(If(SincronizadorEsquema.UltimoInstante = Nothing, "", SincronizadorEsquema.UltimoInstante.ToString("HH:mm")))
                iEsq.SubItems.Add(SincronizadorEsquema.UltimoEstado)
                lstAlertas.Items.Add(iEsq)
            End If

            ' ==== Nivel 0 bis: vigencia del certificado digital ====
            ' Si el .pfx vence, ya no se pueden firmar documentos y la emision se corta
            ' de pronto. Informar con anticipacion (sola, cada vez que se abre Jarvis)
            ' para que se renueve con tiempo y no quede el negocio sin poder facturar.
            Try
                Dim idEmpresa As String = Conexion.BuscarDato("SELECT id FROM tbl_empresa LIMIT 1", 0)
                Dim vence As String = ExtensionesEmpresaRepository.GetValor(idEmpresa, "CERT_VENCE")
                Dim dtVence As DateTime
                If Not String.IsNullOrWhiteSpace(vence) AndAlso DateTime.TryParse(vence.Trim(), dtVence) Then
                    ' Floor rounds down. A certificate expiring in 0.4 days gives 0 ("vence HOY").
                    ' One that expired 0.2 days ago gives -1 ("venció hace 1 día").
                    Dim diasRest As Integer = CInt(Math.Floor((dtVence.ToUniversalTime() - DateTime.UtcNow).TotalDays))
                    ' Nothing is shown while more than 30 days remain. From 16 to 30 days it is
                    ' amber, from 1 to 15 orange, and 0 or less red.
                    If diasRest <= 30 Then
                        Dim iCert As New ListViewItem("●") With {.UseItemStyleForSubItems = True}
                        Dim textoCert As String
                        If diasRest < 0 Then
                            iCert.ForeColor = Rojo
                            textoCert = "Certificado VENCIÓ hace " & Math.Abs(diasRest) & " día(s) — renovar urgente"
                        ElseIf diasRest = 0 Then
                            iCert.ForeColor = Rojo
                            textoCert = "Certificado vence HOY — renovar urgente"
                        ElseIf diasRest <= 15 Then
                            iCert.ForeColor = Naranja
                            textoCert = "Certificado vence en " & diasRest & " día(s)"
                        Else
                            iCert.ForeColor = Ambar
                            textoCert = "Certificado vence en " & diasRest & " día(s)"
                        End If
                        iCert.SubItems.Add("Certificado")
                        iCert.SubItems.Add(dtVence.ToString("dd/MM/yy"))
                        iCert.SubItems.Add(textoCert)
                        iCert.ToolTipText = "Vence el " & dtVence.ToString("dd/MM/yyyy") &
                            ". Renuévelo antes de esa fecha para no interrumpir la emisión."
                        lstAlertas.Items.Add(iCert)
                    End If
                End If
            Catch
            End Try

            ' The same window bounds both the list (>=) and the count of older rows (<), so each
            ' pending row lands in exactly one of the two.
            Dim ventanaDias As Integer = DiasVentana()
            ' Pendientes = que necesitan accion (sin las anuladas: estan cerradas).
            Dim predPend As String = "( UPPER(IFNULL(m.estado_envio_sunat,'')) IN ('ERROR','RECHAZADO') " &
                "  OR UPPER(IFNULL(m.estado_comprobante,'')) = 'RECHAZADO' " &
                "  OR UPPER(IFNULL(m.estado_envio_sunat,'')) IN ('PENDIENTE','ENVIADO','ESPERANDO') " &
                "  OR UPPER(IFNULL(m.estado_baja,'NINGUNO')) NOT IN ('NINGUNO','ACEPTADO') ) " &
                "AND UPPER(IFNULL(m.estado_comprobante,'')) <> 'ANULADO' "
            ' Los muy viejos no bloquean el panel; se cuentan y se muestran en el Monitor.
            Dim sql As String =
                "SELECT m.tipo_documento, m.serie, m.numero, DATE(m.fecha_emision) fem, " &
                "       UPPER(IFNULL(m.estado_envio_sunat,'')) env, UPPER(IFNULL(m.estado_comprobante,'')) comp, " &
                "       UPPER(IFNULL(m.estado_baja,'NINGUNO')) baja, IFNULL(m.observaciones,'') obs, " &
                "       IFNULL(v.Cliente,'') cliente " &
                "FROM tbl_monitor_sunat_pe m " &
                "LEFT JOIN tbl_ventah v ON v.tipdoc=m.tipo_documento AND v.id_terminal=m.serie AND v.id_venta=m.numero " &
                "WHERE " & predPend &
                "  AND m.fecha_emision >= (CURDATE() - INTERVAL " & ventanaDias & " DAY) " &
                "ORDER BY m.fecha_emision DESC LIMIT 300"

            ' Conteo de pendientes mas viejos que la ventana, que quedan en el Monitor.
            Dim viejos As Integer = 0
            Try
                Dim dOv As Object = Conexion.BuscarDato(
                    "SELECT COUNT(*) FROM tbl_monitor_sunat_pe m WHERE " & predPend &
                    " AND m.fecha_emision < (CURDATE() - INTERVAL " & ventanaDias & " DAY)", 0)
                ' Val returns 0 for text it cannot read. If the query fails, viejos stays 0 and
                ' the footer note is left out.
                viejos = CInt(Val(Convert.ToString(dOv)))
            Catch : End Try
            ' Kept in fields because the summary below reads them after the Try block. If an error
            ' occurs before this point, the values from the previous load are shown.
            _viejosFuera = viejos
            _diasVentana = ventanaDias

            ' The SQL caps the list at 300 rows, so the counters and the summary never go beyond
            ' 300 even when more recent rows qualify.
            Dim ds As DataSet = LeerDS(sql)
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each r As DataRow In ds.Tables(0).Rows
                    Dim env As String = r("env").ToString()
                    Dim comp As String = r("comp").ToString()
                    Dim baja As String = r("baja").ToString()
                    ' Indicadores: 🔴 rojo = rechazados/errores SUNAT, 🟡 amarillo = pendientes,
                    ' 🟠 naranja = bajas.
                    Dim nivel As Integer, det As String
                    ' Checks run in severity order, so a row that is both rejected and in
                    ' cancellation counts only as rejected. The Else branch is reached only
                    ' through the cancellation condition, because the WHERE clause already
                    ' requires one of the four.
                    If env = "ERROR" OrElse env = "RECHAZADO" OrElse comp = "RECHAZADO" Then
                        nivel = 0 : nErrores += 1 : det = "Rechazado/Error"
                    ElseIf env = "PENDIENTE" OrElse env = "ENVIADO" OrElse env = "ESPERANDO" Then
                        nivel = 1 : nPend += 1 : det = "Pendiente SUNAT"
                    Else
                        nivel = 2 : nBajas += 1 : det = "Baja en trámite (" & baja & ")"
                    End If
                    ' For example, serie "1" and numero "45" become "001-000045". PadLeft never
                    ' shortens longer values.
                    Dim documento As String = r("tipo_documento").ToString() & " " & r("serie").ToString().PadLeft(3, "0"c) & "-" & r("numero").ToString().PadLeft(6, "0"c)
                    Dim fem As String = If(IsDBNull(r("fem")), "", CDate(r("fem")).ToString("dd/MM/yy"))
                    Dim detCorto As String = det
                    Dim empresa As String = r("cliente").ToString().Trim()
                    If empresa.Length > 0 Then detCorto = det & " · " & empresa

                    Dim ind As String
                    Select Case nivel
                        Case 0 : ind = "🔴"   ' rechazado / error   (máximo peso)
                        Case 1 : ind = "🟡"   ' pendiente de SUNAT  (medio)
                        Case Else : ind = "🟠"   ' baja en trámite     (más bajo)
                    End Select
                    ' Solo el indicador; el documento completo y la fecha
                    ' visibles en columnas, para no repetir la serie y la fecha en cada fila.
                    Dim it As New ListViewItem(ind)
                    it.SubItems.Add(documento)
                    it.SubItems.Add(fem)
                    it.SubItems.Add(detCorto)
                    it.Tag = documento
                    ' Para abrir el Monitor SUNAT en la fecha EXACTA del documento
                    ' (evita abrirlo en el mes corriente y no ver nada).
                    it.Name = If(IsDBNull(r("fem")), "", CDate(r("fem")).ToString("yyyy-MM-dd"))
                    it.ToolTipText = r("obs").ToString()
                    lstAlertas.Items.Add(it)
                Next
            End If

        Catch ex As Exception
            Try
                EventLogHelper.LogError("PanelAlertas.CargarAlertas", ex, "")
            Catch : End Try
        Finally
            ' This pairs with the BeginUpdate above so the list redraws even when loading fails
            ' partway.
            lstAlertas.EndUpdate()
        End Try

        ' Only document rows are counted. A schema or certificate warning alone still shows "Sin
        ' pendientes".
        Dim total As Integer = nErrores + nPend + nBajas
        If total = 0 Then
            lblResumen.Text = $"✓ Sin pendientes en los últimos {_diasVentana} días."
            lblResumen.ForeColor = Color.FromArgb(39, 120, 70)
        Else
            lblResumen.Text = $"🔴 {nErrores} rechazado(s)   🟡 {nPend} pendiente(s)   🟠 {nBajas} baja(s)"
            lblResumen.ForeColor = Navy
        End If
        Dim nota As String = ""
        If _viejosFuera > 0 Then nota = $"  ·  {_viejosFuera} anterior(es) a {_diasVentana} días, en el Monitor"
        lblActualizado.Text = "Actualizado " & Now.ToString("dd/MM/yyyy HH:mm") &
            If(total > 0, "  ·  doble clic abre el Monitor", "") & nota
        ' Tooltips carry each row's observations and the certificate's due date.
        Try : lstAlertas.ShowItemToolTips = True : Catch : End Try
    End Sub

    Private Function LeerDS(ByVal sql As String) As DataSet
        Dim ds As New DataSet()
        ' With no connection the panel shows an empty list and a "no pending" summary instead of
        ' throwing.
        If cnMySQL Is Nothing Then Return ds
        If cnMySQL.State <> ConnectionState.Open Then
            cnMySQL.Open()
            ' Re-aplica la identidad de sesion sobre la conexion recien (re)abierta.
            IdentidadSesion.Aplicar(cnMySQL)
        End If
        Using da As New MySqlDataAdapter(sql, cnMySQL)
            da.Fill(ds)
        End Using
        Return ds
    End Function

    ''' <summary>Abre (o trae al frente) el Monitor SUNAT en la fecha EXACTA del pendiente
    ''' seleccionado, en vez del mes corriente, para que el comprobante se vea enseguida.</summary>
    Private Sub AbrirMonitor(sender As Object, e As EventArgs)
        Try
            If Me.DockPanel Is Nothing Then Return
            ' With no selection (for example, the button pressed on an empty list), the monitor
            ' opens without a specific date.
            Dim fechaDoc As Date? = Nothing
            If lstAlertas.SelectedItems.Count > 0 Then
                Dim f As Date
                If Date.TryParseExact(Convert.ToString(lstAlertas.SelectedItems(0).Name),
                                      "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture,
                                      Globalization.DateTimeStyles.None, f) Then
                    fechaDoc = f
                End If
            End If
            ' An existing monitor is reused and moved to the date. A new one receives the date
            ' before Show, since it is not displayed yet.
            For Each c As WeifenLuo.WinFormsUI.Docking.IDockContent In Me.DockPanel.Contents
                If TypeOf c Is MonitorSunat Then
                    Dim m As MonitorSunat = DirectCast(c, MonitorSunat)
                    m.Activate()
                    If fechaDoc.HasValue Then m.AbrirEnFecha(fechaDoc.Value)
                    Return
                End If
            Next
            Dim monitor As New MonitorSunat()
            If fechaDoc.HasValue Then monitor.SolicitarFecha(fechaDoc.Value)
            monitor.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            Try : EventLogHelper.LogError("PanelAlertas.AbrirMonitor", ex, "") : Catch : End Try
        End Try
    End Sub

    ' =========================================================================
    ' Persistencia de la posición del panel (como los satélites).
    ' =========================================================================
    Private Sub PanelAlertas_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If e.CloseReason = CloseReason.UserClosing Then
                ' Only a user close stores 0. Closing because the application exits keeps the last
                ' saved dock position.
                Main.GuardarPrefAlertas(_usuarioLogueado, 0)   ' la X desasigna => oculto al abrir
            End If
        Catch : End Try
    End Sub

    Private Sub PanelAlertas_DockStateChanged(sender As Object, e As EventArgs) Handles Me.DockStateChanged
        Try
            Dim s As DockState = Me.DockState
            ' Transitional and hidden states are not saved, so they cannot overwrite the user's
            ' real position.
            If s = DockState.Unknown OrElse s = DockState.Hidden Then Return
            ' The -999 start value is not a DockState value, so the first real state is always
            ' saved. After that, only changes trigger a save.
            If CInt(s) = _ultimoDockGuardado Then Return
            _ultimoDockGuardado = CInt(s)
            Main.GuardarPrefAlertas(_usuarioLogueado, CInt(s))
        Catch : End Try
    End Sub
End Class
