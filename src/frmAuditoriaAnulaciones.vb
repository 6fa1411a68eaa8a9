''' <summary>
''' Pantalla de auditoría — registro de cada nota de venta
''' anulada con su estado de cobro al momento de la anulación.
'''
''' Diseñada para detectar posibles sustracciones de efectivo cuando
''' una venta cobrada es anulada.
''' </summary>
Public Class frmAuditoriaAnulaciones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows are rebuilt from scratch by Cargar on every filter change, so the list always shows one
    ''' query result and nothing accumulated.
    ''' </summary>
    Private _lv As ListView
    Private _ts As ToolStrip
    Private _statusBar As StatusStrip
    Private _lblTotal As ToolStripStatusLabel

    ''' <summary>
    ''' These hosts wrap DateTimePicker controls so they can sit in the toolbar, and Cargar casts
    ''' their Control back to DateTimePicker to read the dates.
    ''' </summary>
    Private _dtpDesde As ToolStripControlHost
    Private _dtpHasta As ToolStripControlHost
    Private _txtUsuario As ToolStripTextBox
    Private _chkSoloEfectivo As ToolStripButton

    ''' <summary>
    ''' The UI must be built before Cargar runs, because Cargar reads the toolbar filters and fills
    ''' the list view and status label.
    ''' </summary>
    Public Sub New()
        InicializarUI()
        Cargar()
    End Sub

    ''' <summary>
    ''' Builds the toolbar filters, the result list and the status bar, and wires every filter to
    ''' reload the list.
    ''' </summary>
    Private Sub InicializarUI()
        Me.Text = "Auditoría de anulaciones"
        Me.Size = New Size(1200, 620)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = True
        Me.Font = New Font("Segoe UI", 9)

        _ts = New ToolStrip With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System,
            .AutoSize = False,
            .Height = 34,
            .ImageScalingSize = New System.Drawing.Size(16, 16),
            .Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        }

        Dim btnRefresh As New ToolStripButton("⟳ Refrescar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .Size = New Size(90, 24),
            .ForeColor = Color.FromArgb(33, 150, 243)
        }
        ' The refresh button runs the same query with the current filters.
        AddHandler btnRefresh.Click, Sub(s, e) Cargar()

        ' The start date is set inside the initializer, before the ValueChanged handler is
        ' attached, so no reload fires while the form is being built.
        Dim dP As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 105,
            .Value = DateTime.Today.AddDays(-30)}
        AddHandler dP.ValueChanged, Sub(s, e) Cargar()
        _dtpDesde = New ToolStripControlHost(dP)

        Dim dH As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 105,
            .Value = DateTime.Today}
        AddHandler dH.ValueChanged, Sub(s, e) Cargar()
        _dtpHasta = New ToolStripControlHost(dH)

        Dim lblUs As New ToolStripLabel("  Usuario: ") With {
            .Font = New Font("Segoe UI", 9, FontStyle.Bold)
        }
        _txtUsuario = New ToolStripTextBox With {
            .AutoSize = False,
            .Size = New Size(150, 22),
            .ToolTipText = "Filtrar por usuario que anuló"
        }
        ' The query reruns on every keystroke in the user box, so the list narrows as the name is
        ' typed.
        AddHandler _txtUsuario.TextChanged, Sub(s, e) Cargar()

        ' A toggle button that acts as a checkbox: with CheckOnClick each click flips Checked and
        ' raises CheckedChanged, which reloads with or without the cash-only condition.
        _chkSoloEfectivo = New ToolStripButton("Solo con efectivo") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .CheckOnClick = True,
            .Size = New Size(130, 24),
            .ForeColor = Color.FromArgb(220, 53, 69)
        }
        AddHandler _chkSoloEfectivo.CheckedChanged, Sub(s, e) Cargar()

        Dim btnExcel As New ToolStripButton("⤓ Excel") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .Size = New Size(80, 24),
            .ForeColor = Color.FromArgb(46, 125, 50),
            .ToolTipText = "Exportar la vista actual a Excel"
        }
        AddHandler btnExcel.Click, AddressOf ExportarExcel

        _ts.Items.AddRange({
            btnRefresh, New ToolStripSeparator(),
            New ToolStripLabel("Desde:") With {.Font = New Font("Segoe UI", 9, FontStyle.Bold)},
            _dtpDesde,
            New ToolStripLabel(" Hasta:") With {.Font = New Font("Segoe UI", 9, FontStyle.Bold)},
            _dtpHasta,
            New ToolStripSeparator(),
            lblUs, _txtUsuario,
            New ToolStripSeparator(),
            _chkSoloEfectivo,
            New ToolStripSeparator(),
            btnExcel
        })

        _lv = New ListView With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .MultiSelect = False,
            .GridLines = True,
            .HideSelection = False,
            .Font = New Font("Segoe UI", 9.5),
            .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.White
        }
        ' Cargar adds subitems in exactly this column order, so a column added here needs a
        ' matching subitem there.
        _lv.Columns.Add("Fecha", 130)
        _lv.Columns.Add("Usuario", 90)
        _lv.Columns.Add("PC", 100)
        _lv.Columns.Add("Doc", 50)
        _lv.Columns.Add("Serie", 50)
        _lv.Columns.Add("N°", 70)
        _lv.Columns.Add("Cliente", 200)
        _lv.Columns.Add("Monto", 80)
        _lv.Columns.Add("Cond. Pago", 110)
        _lv.Columns.Add("Efectivo", 70)
        _lv.Columns.Add("Métodos", 130)
        _lv.Columns.Add("Estado previo", 90)

        _statusBar = New StatusStrip With {
            .Dock = DockStyle.Bottom,
            .SizingGrip = False,
            .BackColor = Color.FromArgb(248, 250, 252)
        }
        _lblTotal = New ToolStripStatusLabel With {
            .Text = "0 anulaciones",
            .Font = New Font("Segoe UI", 9, FontStyle.Italic),
            .ForeColor = Color.FromArgb(71, 85, 105),
            .Spring = True,
            .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        }
        _statusBar.Items.Add(_lblTotal)

        ' WinForms docks the last-added control first, so adding the Fill list before the Top
        ' toolbar and Bottom status bar lets the list take only the space they leave.
        Me.Controls.Add(_lv)
        Me.Controls.Add(_ts)
        Me.Controls.Add(_statusBar)
    End Sub

    ''' <summary>
    ''' Builds a filtered query over the audit table, fills the list with one row per record, newest
    ''' first, and writes the count and amount totals to the status bar; on failure it logs the
    ''' error and shows a message.
    ''' </summary>
    Private Sub Cargar()
        Try
            Dim dtpD As DateTimePicker = DirectCast(_dtpDesde.Control, DateTimePicker)
            Dim dtpH As DateTimePicker = DirectCast(_dtpHasta.Control, DateTimePicker)
            ' Backslashes and single quotes are doubled so the typed text lands inside a quoted
            ' SQL literal; for example, o'neil becomes o''neil.
            Dim us As String = _txtUsuario.Text.Trim().Replace("\", "\\").Replace("'", "''")
            Dim soloEfc As Boolean = _chkSoloEfectivo.Checked

            ' The range covers whole days: Desde at 00:00:00 through Hasta at 23:59:59. If Desde
            ' is later than Hasta, no row matches and the list comes back empty.
            Dim sqlw As String = "SELECT fecha_anulacion, IFNULL(usuario_logueado,'') AS usuario, " &
                                 "       IFNULL(terminal_pc,'') AS pc, tipo_doc, id_terminal_pos, id_venta, " &
                                 "       IFNULL(nombre_cliente,'') AS cliente, IFNULL(monto_total,0) AS monto, " &
                                 "       IFNULL(cond_pago_desc,'') AS condpago, pago_efectivo, " &
                                 "       IFNULL(metodos_pago,'') AS metodos, IFNULL(estado_previo,'') AS estprev " &
                                 "  FROM tbl_auditoria_anulaciones " &
                                 " WHERE fecha_anulacion >= '" & Format(dtpD.Value.Date, "yyyy-MM-dd") & " 00:00:00' " &
                                 "  AND fecha_anulacion <= '" & Format(dtpH.Value.Date, "yyyy-MM-dd") & " 23:59:59'"
            ' The user filter matches any part of the name, so typing "ana" also matches longer
            ' names containing it.
            If us.Length > 0 Then sqlw &= " AND usuario_logueado LIKE '%" & us & "%'"
            If soloEfc Then sqlw &= " AND pago_efectivo = 1"
            sqlw &= " ORDER BY fecha_anulacion DESC"

            Dim ds As DataSet = BDTools.CargaDS(sqlw)
            _lv.BeginUpdate()
            _lv.Items.Clear()
            Dim total As Integer = 0
            Dim montoTot As Decimal = 0
            Dim con_efc As Integer = 0
            Dim mont_efc As Decimal = 0

            ' With no data set or no table, the list is left empty and the totals below stay at
            ' zero.
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                For Each r As DataRow In ds.Tables(0).Rows
                    Dim monto As Decimal = Convert.ToDecimal(r("monto"))
                    Dim conEfc As Boolean = (Convert.ToInt32(r("pago_efectivo")) = 1)
                    Dim li As New ListViewItem(Format(Convert.ToDateTime(r("fecha_anulacion")), "dd/MM/yyyy HH:mm"))
                    ' Without this, every subitem takes the item's style, and the bold amount font
                    ' and the cash colors set below would not show.
                    li.UseItemStyleForSubItems = False
                    li.SubItems.Add(r("usuario").ToString())
                    li.SubItems.Add(r("pc").ToString())
                    li.SubItems.Add(r("tipo_doc").ToString())
                    li.SubItems.Add(r("id_terminal_pos").ToString())
                    li.SubItems.Add(r("id_venta").ToString())
                    li.SubItems.Add(r("cliente").ToString())
                    ' The amount is formatted with a grouping separator and two decimals under the
                    ' current culture, and only this cell is made bold.
                    Dim ssMonto As ListViewItem.ListViewSubItem = li.SubItems.Add(monto.ToString("##,##0.00"))
                    ssMonto.Font = New Font(_lv.Font, FontStyle.Bold)
                    li.SubItems.Add(r("condpago").ToString())
                    Dim ssEfc As ListViewItem.ListViewSubItem = li.SubItems.Add(If(conEfc, "✓ SÍ", "—"))
                    li.SubItems.Add(r("metodos").ToString())
                    li.SubItems.Add(r("estprev").ToString())
                    ' Cash rows get a tinted background on every cell, because item styles no
                    ' longer reach subitems, and they add to the separate cash counters.
                    If conEfc Then
                        li.BackColor = Color.FromArgb(255, 245, 245)
                        For Each ss As ListViewItem.ListViewSubItem In li.SubItems
                            ss.BackColor = Color.FromArgb(255, 245, 245)
                        Next
                        ssEfc.ForeColor = Color.FromArgb(180, 30, 30)
                        con_efc += 1
                        mont_efc += monto
                    End If
                    _lv.Items.Add(li)
                    total += 1
                    montoTot += monto
                Next
            End If
            _lv.EndUpdate()
            ' For three rows of 10.00, 20.00 and 5.00 where only the 20.00 one was cash, this
            ' reads "3 anulación(es) · Total: S/. 35.00 · Con efectivo: 1 (S/. 20.00)".
            _lblTotal.Text = $"{total} anulación(es)  ·  Total: S/. {montoTot.ToString("##,##0.00")}  ·  " &
                $"Con efectivo: {con_efc} (S/. {mont_efc.ToString("##,##0.00")})"
        Catch ex As Exception
            EventLogHelper.LogError("frmAuditoriaAnulaciones.Cargar", ex, Nothing)
            MessageBox.Show(Me, "Error al cargar: " & ex.Message, "Auditoría", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the rows currently shown, so the active filters decide what goes to the file, then
    ''' opens that file in a spreadsheet program.
    ''' </summary>
    Private Sub ExportarExcel(sender As Object, e As EventArgs)
        Try
            ' An empty list stops here with a notice, so no empty file is written or opened.
            If _lv.Items.Count = 0 Then
                MessageBox.Show(Me, "No hay datos para exportar.", "Auditoría", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim xml As New xmlClassExport()
            Dim rutaArchivo As String = xml.ExportListView(_lv)
            ExcelXmlExporter.OpenWithSpreadsheetApp(rutaArchivo)
        Catch ex As Exception
            EventLogHelper.LogError("frmAuditoriaAnulaciones.ExportarExcel", ex, Nothing)
            MessageBox.Show(Me, "Error al exportar: " & ex.Message, "Auditoría", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
