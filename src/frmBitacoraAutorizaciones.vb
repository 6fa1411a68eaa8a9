''' <summary>
''' Read-only window listing entries from tbl_autorizaciones_log, newest first and capped at 1000,
''' filtered by period and by granted or denied, with a summary line and an export. Cargar rebuilds
''' the list when the window is first shown and whenever either filter changes. FiltroFecha and
''' FiltroResultado each return a SQL fragment that is appended after WHERE 1=1. Exportar takes the
''' list as it is currently filled.
''' </summary>
Public Class frmBitacoraAutorizaciones
    Inherits Form

    Private _lista As ListView
    Private _cboRango As ComboBox
    Private _cboQue As ComboBox
    Private _lblResumen As Label

    Public Sub New()
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        Me.Text = "Bitácora de autorizaciones"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(940, 520)
        Me.MinimumSize = New Size(760, 400)
        Me.BackColor = Color.White
        Me.Font = New Font("Segoe UI", 9)

        ' Barra superior: filtros + exportar
        Dim barra As New Panel() With {.Dock = DockStyle.Top, .Height = 52, .BackColor = Color.FromArgb(248, 249, 251)}
        barra.Controls.Add(New Label() With {.Text = "Periodo:", .Left = 16, .Top = 17, .AutoSize = True, .ForeColor = Color.FromArgb(55, 65, 81)})
        _cboRango = New ComboBox() With {.Left = 74, .Top = 14, .Width = 150, .DropDownStyle = ComboBoxStyle.DropDownList}
        _cboRango.Items.AddRange(New Object() {"Hoy", "Últimos 7 días", "Últimos 30 días", "Todo"})
        ' The index is set before the handler is attached, so building the window does not query;
        ' the first load comes from Shown.
        _cboRango.SelectedIndex = 1
        AddHandler _cboRango.SelectedIndexChanged, Sub() Cargar()
        barra.Controls.Add(_cboRango)

        barra.Controls.Add(New Label() With {.Text = "Mostrar:", .Left = 244, .Top = 17, .AutoSize = True, .ForeColor = Color.FromArgb(55, 65, 81)})
        _cboQue = New ComboBox() With {.Left = 302, .Top = 14, .Width = 180, .DropDownStyle = ComboBoxStyle.DropDownList}
        _cboQue.Items.AddRange(New Object() {"Todo", "Solo rechazos", "Solo concedidas"})
        ' Set before the handler is attached for the same reason as the period filter.
        _cboQue.SelectedIndex = 0
        AddHandler _cboQue.SelectedIndexChanged, Sub() Cargar()
        barra.Controls.Add(_cboQue)

        Dim btnExportar As New Button() With {.Text = "Exportar", .Left = 500, .Top = 12, .Width = 90, .Height = 28, .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(240, 242, 245), .ForeColor = Color.FromArgb(60, 70, 84)}
        btnExportar.FlatAppearance.BorderSize = 0
        AddHandler btnExportar.Click, AddressOf Exportar
        barra.Controls.Add(btnExportar)
        Me.Controls.Add(barra)

        ' Pie: resumen y cerrar
        Dim pie As New Panel() With {.Dock = DockStyle.Bottom, .Height = 40}
        _lblResumen = New Label() With {.Left = 16, .Top = 12, .Width = 620, .Height = 20, .ForeColor = Color.FromArgb(90, 100, 112)}
        pie.Controls.Add(_lblResumen)
        Dim btnCerrar As New Button() With {.Text = "Cerrar", .Width = 90, .Height = 28, .Top = 6, .Anchor = AnchorStyles.Top Or AnchorStyles.Right, .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.OK, .BackColor = Color.FromArgb(240, 242, 245), .ForeColor = Color.FromArgb(90, 100, 112)}
        ' Placed from the footer's own width at build time: width - 106 leaves a 16 px right
        ' margin. The right anchor keeps that margin when docking or resizing widens the footer.
        btnCerrar.Left = pie.Width - 106
        btnCerrar.FlatAppearance.BorderSize = 0
        pie.Controls.Add(btnCerrar)
        Me.CancelButton = btnCerrar
        Me.Controls.Add(pie)

        ' La lista llena el resto.
        _lista = New ListView() With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .GridLines = False, .HideSelection = False, .MultiSelect = False, .Font = New Font("Segoe UI", 9)}
        _lista.Columns.Add("Fecha y hora", 130)
        _lista.Columns.Add("Acción", 160)
        _lista.Columns.Add("Resultado", 90)
        _lista.Columns.Add("Operaba", 110)
        _lista.Columns.Add("Autorizó", 110)
        _lista.Columns.Add("Documento", 120)
        _lista.Columns.Add("Detalle", 300)
        Me.Controls.Add(_lista)
        ' Docking lays out controls from the back of the z-order to the front. Bringing the list
        ' to the front last makes it lay out last, so it fills the space left between the top bar
        ' and the footer.
        barra.BringToFront()
        pie.BringToFront()
        _lista.BringToFront()

        AddHandler Me.Shown, Sub() Cargar()
    End Sub

    ' Filtro de fecha según la selección del usuario.
    Private Function FiltroFecha() As String
        Select Case _cboRango.SelectedIndex
            Case 0 : Return " AND DATE(FechaHora) = CURDATE() "
            Case 1 : Return " AND FechaHora >= DATE_SUB(NOW(), INTERVAL 7 DAY) "
            Case 2 : Return " AND FechaHora >= DATE_SUB(NOW(), INTERVAL 30 DAY) "
            Case Else : Return " "
        End Select
    End Function

    Private Function FiltroResultado() As String
        Select Case _cboQue.SelectedIndex
            Case 1 : Return " AND Concedida = 0 "
            Case 2 : Return " AND Concedida = 1 "
            Case Else : Return " "
        End Select
    End Function

    Private Sub Cargar()
        Try
            _lista.BeginUpdate()
            _lista.Items.Clear()
            ' WHERE 1=1 lets both fragments start with AND whichever of them are active. id DESC
            ' orders entries that share the same FechaHora.
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT FechaHora, Tipo, Usuario, IFNULL(Supervisor,'') Supervisor, " &
                "       IFNULL(Documento,'') Documento, IFNULL(Detalle,'') Detalle, Concedida " &
                "  FROM tbl_autorizaciones_log WHERE 1=1 " & FiltroFecha() & FiltroResultado() &
                " ORDER BY FechaHora DESC, id DESC LIMIT 1000")

            ' Returns with the list already cleared; Finally still calls EndUpdate.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                _lblResumen.Text = "Sin registros."
                Return
            End If

            Dim rechazos As Integer = 0
            For Each row As DataRow In ds.Tables(0).Rows
                ' Any value that Val does not read as 1 counts as a rejection and is drawn in red.
                Dim concedida As Boolean = (Val(row("Concedida").ToString()) = 1)
                If Not concedida Then rechazos += 1
                Dim it As New ListViewItem(Convert.ToDateTime(row("FechaHora")).ToString("dd/MM/yyyy HH:mm"))
                it.SubItems.Add(AutorizacionService.NombreDeAccion(row("Tipo").ToString()))
                it.SubItems.Add(If(concedida, "Concedida", "Rechazada"))
                it.SubItems.Add(row("Usuario").ToString())
                ' The query already turns NULL into an empty string, which is shown as a dash.
                it.SubItems.Add(If(row("Supervisor").ToString().Length = 0, "—", row("Supervisor").ToString()))
                it.SubItems.Add(row("Documento").ToString())
                it.SubItems.Add(row("Detalle").ToString())
                If Not concedida Then it.ForeColor = Color.FromArgb(192, 57, 43)
                _lista.Items.Add(it)
            Next

            Dim total As Integer = _lista.Items.Count
            ' Exactly 1000 rows means the LIMIT was reached and older entries are hidden, so a
            ' note is added. With 999 rows there is no note. The label turns amber when there are
            ' rejections.
            _lblResumen.Text = $"{total} registro(s) · {rechazos} rechazo(s)" &
                If(total = 1000, "  ·  se muestran los 1000 más recientes", "")
            _lblResumen.ForeColor = If(rechazos > 0, Color.FromArgb(180, 95, 6), Color.FromArgb(90, 100, 112))
        Catch ex As Exception
            EventLogHelper.LogError("frmBitacoraAutorizaciones.Cargar", ex, Nothing)
            ' Rows added before the error stay in the list.
            _lblResumen.Text = "No se pudo leer la bitácora: " & ex.Message
            _lblResumen.ForeColor = Color.FromArgb(192, 57, 43)
        Finally
            ' Pairs with BeginUpdate on every path, including the early Return and the error path.
            _lista.EndUpdate()
        End Try
    End Sub

    Private Sub Exportar(sender As Object, e As EventArgs)
        Try
            Dim xml As New xmlClassExport()
            ' Exports only what the list holds, so the current filters and the 1000-row cap apply.
            ExcelXmlExporter.OpenWithSpreadsheetApp(xml.ExportListView(_lista))
        Catch ex As Exception
            EventLogHelper.LogError("frmBitacoraAutorizaciones.Exportar", ex, Nothing)
            MessageBox.Show(Me, "No se pudo exportar: " & ex.Message, "Bitácora", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
