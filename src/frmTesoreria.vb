''' <summary>
''' Pantalla de Tesorería (WI-02). Muestra las cuentas bancarias con
''' su saldo más reciente y permite importar estados de cuenta en
''' formato específico del banco (por ahora BCP). Al seleccionar una
''' cuenta se listan sus últimos movimientos.
'''
''' La interfaz se construye en código.
''' </summary>
Partial Public Class frmTesoreria

    ''' <summary>
    ''' InicializarUI must run before CargarCuentas, because CargarCuentas fills the lists and
    ''' status labels that InicializarUI creates.
    ''' </summary>
    Public Sub New()
        Text = "Tesorería"
        Size = New Size(1040, 660)

        InicializarUI()
        CargarCuentas()
    End Sub

    Private Sub InicializarUI()
        Dim toolbar As New ToolStrip() With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System,
            .AutoSize = False,
            .Height = 36,
            .ImageScalingSize = New Size(16, 16)
        }
        Dim btnImportar As New ToolStripButton("📥 &Importar extracto / saldos") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True,
            .ForeColor = Color.FromArgb(30, 64, 175)
        }
        Dim btnRefrescar As New ToolStripButton("⟳ &Refrescar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True
        }
        AddHandler btnImportar.Click, Sub() ImportarArchivo()
        AddHandler btnRefrescar.Click, Sub() CargarCuentas()
        toolbar.Items.AddRange(New ToolStripItem() {btnImportar, New ToolStripSeparator(), btnRefrescar})

        ' === Split: cuentas arriba, movimientos abajo ===
        Dim split As New SplitContainer() With {
            .Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal
        }

        _lvCuentas = NuevaLista()
        _lvCuentas.Columns.Add("Banco", 190)
        _lvCuentas.Columns.Add("Mon", 42)
        _lvCuentas.Columns.Add("Número", 160)
        _lvCuentas.Columns.Add("Titular", 220)
        _lvCuentas.Columns.Add("Tipo", 90)
        _lvCuentas.Columns.Add("Saldo líquido", 110, HorizontalAlignment.Right)
        _lvCuentas.Columns.Add("Saldo contable", 115, HorizontalAlignment.Right)
        _lvCuentas.Columns.Add("Actualizado", 130)
        ' SelectedIndexChanged fires on deselect as well as on select. With nothing selected,
        ' CargarMovimientos just clears the lower list.
        AddHandler _lvCuentas.SelectedIndexChanged, Sub() CargarMovimientos()
        split.Panel1.Controls.Add(_lvCuentas)

        Dim lblMov As New Label() With {
            .Text = "  Movimientos de la cuenta seleccionada", .Dock = DockStyle.Top,
            .Height = 24, .Font = New Font("Segoe UI", 9, FontStyle.Bold),
            .ForeColor = Color.FromArgb(30, 64, 175), .TextAlign = ContentAlignment.MiddleLeft
        }
        _lvMovs = NuevaLista()
        _lvMovs.Columns.Add("Fecha", 90)
        _lvMovs.Columns.Add("Descripción", 330)
        _lvMovs.Columns.Add("Monto", 115, HorizontalAlignment.Right)
        _lvMovs.Columns.Add("N° operación", 110)
        _lvMovs.Columns.Add("Agencia", 90)
        _lvMovs.Columns.Add("Conciliado", 90)
        split.Panel2.Controls.Add(_lvMovs)
        ' The label is added after the list, so it docks to the top first and the list fills the
        ' remaining space.
        split.Panel2.Controls.Add(lblMov)

        Dim status As New StatusStrip()
        _lblTotal = New ToolStripStatusLabel("0 cuentas")
        _lblSaldo = New ToolStripStatusLabel("") With {.Spring = True, .TextAlign = ContentAlignment.MiddleRight}
        status.Items.Add(_lblTotal)
        status.Items.Add(_lblSaldo)

        ' Docking is laid out from the last added control back to the first. So the toolbar takes
        ' the top, the status strip the bottom, and the split container fills what is left.
        Controls.Add(split)
        Controls.Add(status)
        Controls.Add(toolbar)

        ' SplitterDistance is set once the form is shown, when the container has its final size.
        ' An exception from a value that doesn't fit is swallowed, and the default split is kept.
        AddHandler Shown, Sub()
                              Try
                                  split.SplitterDistance = 230
                              Catch
                              End Try
                          End Sub
    End Sub

    ''' <summary>
    ''' Both lists share this setup: single-row selection that stays highlighted when the list loses
    ''' focus.
    ''' </summary>
    Private Function NuevaLista() As ListView
        Return New ListView() With {
            .Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
            .GridLines = True, .MultiSelect = False, .HideSelection = False,
            .Font = New Font("Segoe UI", 9)
        }
    End Function

#Region "Import"

    Private Sub ImportarArchivo()
        Using dlg As New OpenFileDialog()
            dlg.Title = "Importar archivo de banco (BCP: lista de cuentas o estado de cuenta)"
            dlg.Filter = "Archivos de banco (*.csv;*.txt)|*.csv;*.txt|Todos los archivos (*.*)|*.*"
            ' Cancelling the dialog leaves the screen unchanged.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The current Windows user name is passed as the user recorded for the import.
            Dim res = TesoreriaImporter.ImportarArchivo(dlg.FileName, Environment.UserName)
            If res.Exitoso Then
                MessageBox.Show(res.Mensaje, "Tesorería — importación",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Only a successful import reloads the accounts, which also clears the movements
                ' and reselects the first account.
                CargarCuentas()
            Else
                MessageBox.Show(res.Mensaje, "Tesorería — importación",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Using
    End Sub

#End Region

#Region "Cargas"

    ''' <summary>
    ''' Any failure is logged, not shown to the user, and the list may stay partly filled.
    ''' </summary>
    Private Sub CargarCuentas()
        Try
            _lvCuentas.Items.Clear()
            Dim dt = TesoreriaRepo.ListarCuentas()
            Dim totalContable As Decimal = 0D
            If dt IsNot Nothing Then
                For Each row As DataRow In dt.Rows
                    Dim it As New ListViewItem(Convert.ToString(row("Banco")).Trim())
                    ' Tag keeps the account id that CargarMovimientos reads to query that
                    ' account's movements.
                    it.Tag = Convert.ToInt32(row("id"))
                    it.SubItems.Add(Convert.ToString(row("Simbolo")).Trim())
                    it.SubItems.Add(Convert.ToString(row("numero")))
                    it.SubItems.Add(Convert.ToString(row("titular")))
                    it.SubItems.Add(Convert.ToString(row("tipo")))
                    it.SubItems.Add(SafeDec(row("saldo_liquido")).ToString("N2"))
                    it.SubItems.Add(SafeDec(row("saldo_contable")).ToString("N2"))
                    it.SubItems.Add(If(Convert.IsDBNull(row("fecha_saldo")), "",
                                        Convert.ToDateTime(row("fecha_saldo")).ToString("dd/MM/yyyy HH:mm")))
                    _lvCuentas.Items.Add(it)
                    ' Only accounts in S/ add to the total, so amounts in other currencies are
                    ' never mixed in. For example, S/ 1,000.50 and S/ 250.00 plus a USD 300.00
                    ' account give a total of 1,250.50.
                    If Convert.ToString(row("Simbolo")).Trim() = "S/" Then
                        totalContable += SafeDec(row("saldo_contable"))
                    End If
                Next
            End If
            _lblTotal.Text = String.Format("{0} cuenta(s)", _lvCuentas.Items.Count)
            _lblSaldo.Text = String.Format("Saldo contable total S/: {0:N2}", totalContable)
            _lvMovs.Items.Clear()
            ' Selecting the first account raises SelectedIndexChanged, which loads that account's
            ' movements.
            If _lvCuentas.Items.Count > 0 Then _lvCuentas.Items(0).Selected = True
        Catch ex As Exception
            EventLogHelper.LogError("Tesorería: error cargando cuentas", ex, Nothing)
        End Try
    End Sub

    Private Sub CargarMovimientos()
        Try
            _lvMovs.Items.Clear()
            If _lvCuentas.SelectedItems.Count = 0 Then Return
            Dim idCuenta As Integer = Convert.ToInt32(_lvCuentas.SelectedItems(0).Tag)
            ' Shows at most the 500 newest movements of the account.
            Dim dt = TesoreriaRepo.ListarMovimientos(idCuenta, 500)
            If dt Is Nothing Then Return
            For Each row As DataRow In dt.Rows
                Dim it As New ListViewItem(Convert.ToDateTime(row("fecha")).ToString("dd/MM/yyyy"))
                ' Without this line the row style would override the amount cell's own ForeColor.
                it.UseItemStyleForSubItems = False
                it.SubItems.Add(Convert.ToString(row("descripcion")))
                Dim monto = SafeDec(row("monto"))
                Dim si = it.SubItems.Add(monto.ToString("N2"))
                ' Negative amounts are shown in red; zero and positive amounts in green.
                si.ForeColor = If(monto < 0, Color.Firebrick, Color.FromArgb(22, 163, 74))
                it.SubItems.Add(Convert.ToString(row("nro_operacion")))
                it.SubItems.Add(Convert.ToString(row("agencia")))
                ' conciliado = 1 shows "Sí"; any other value leaves the cell blank.
                it.SubItems.Add(If(Convert.ToInt32(row("conciliado")) = 1, "Sí", ""))
                _lvMovs.Items.Add(it)
            Next
        Catch ex As Exception
            EventLogHelper.LogError("Tesorería: error cargando movimientos", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a cell value into a Decimal without throwing. Nothing or DBNull gives 0, and a string
    ''' that Decimal.TryParse accepts under the current culture is used as is. Otherwise
    ''' Convert.ToDecimal is tried, and any failure gives 0; for example, "abc" yields 0.
    ''' </summary>
    Private Shared Function SafeDec(o As Object) As Decimal
        If o Is Nothing OrElse Convert.IsDBNull(o) Then Return 0D
        Dim v As Decimal
        If Decimal.TryParse(Convert.ToString(o), v) Then Return v
        Try
            Return Convert.ToDecimal(o)
        Catch
            Return 0D
        End Try
    End Function

#End Region

End Class
