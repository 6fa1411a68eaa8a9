''' <summary>
''' Shows commission records for a date range, optionally filtered by salesperson name, in one
''' docked list. The list holds either detail rows or a per-month, per-salesperson summary,
''' depending on which button was last used, and the Excel export writes whatever it holds at that
''' moment. Every query builds its SQL from the same date pickers and name box, fills LstDetalle
''' through ModListview.ListViewLS, and then bands the rows with alternating background colors. The
''' buttons are disabled while a query or export runs. When they are re-enabled, export is available
''' only if the list has rows.
''' </summary>
Public Class ExploraComisiones
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Callers switch the three buttons off before a query or export and back on after it finishes.
    ''' </summary>
    Private Sub ActivaTools(Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btnResumen.Enabled = Opcion
    End Sub

    ''' <summary>
    ''' Must run after ActivaTools(True), because that call would otherwise leave export enabled on
    ''' an empty list.
    ''' </summary>
    Private Sub ActivaToolsP(Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub

    Private Sub CargarComisiones()
        ActivaTools(False)
        Dim Where As String = " "

        ' The upper bound is the day after Hasta and is exclusive, so rows timed during the Hasta
        ' day still match; a Hasta of the 15th yields FechaComision < the 16th.
        Where = Where & " FechaComision >= '" & Format(TxtDesde.Value, "yyyy-MM-dd") _
                      & "' AND FechaComision < '" & Format(TxtHasta.Value.Date.AddDays(1), "yyyy-MM-dd") & "'"

        If TxtVendedor.Text.Trim.Length > 0 Then
            ' Backslashes and single quotes in the name are doubled before the text is placed
            ' inside the LIKE pattern.
            Where = Where & " AND Nombres LIKE '%" & TxtVendedor.Text.Trim.Replace("\", "\\").Replace("'", "''") & "%'"
        End If

        Dim ConsultaSQL As String =
            "SELECT * FROM vw_comisionesliquidacion WHERE" & Where &
            " ORDER BY FechaComision, Nombres"

        ModListview.ListViewLS(LstDetalle, ConsultaSQL, False, "", 0, -1)
        ' Banding reads the rows that ListViewLS just loaded, so it must follow that call.
        Me.ColorizarLista()
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub CargarResumen()
        ActivaTools(False)
        ' Resumen agrupado por vendedor y mes
        Dim Where As String = ""
        If TxtVendedor.Text.Trim.Length > 0 Then
            Where = " AND Nombres LIKE '%" & TxtVendedor.Text.Trim.Replace("\", "\\").Replace("'", "''") & "%'"
        End If

        Dim ConsultaSQL As String =
            "SELECT YEAR(FechaComision) Ejercicio, " &
            "       MONTH(FechaComision) Mes, " &
            "       MIN(FechaComision) Desde, " &
            "       MAX(FechaComision) Hasta, " &
            "       id_vendedor, " &
            "       Nombres Vendedor, " &
            "       COUNT(DISTINCT id_venta) Documentos, " &
            "       ROUND(SUM(Comision), 2) Comision, null " &
            " FROM vw_comisionesliquidacion " &
            "WHERE (FechaComision >= '" & Format(TxtDesde.Value, "yyyy-MM-dd") & "' " &
            " AND FechaComision < '" & Format(TxtHasta.Value.Date.AddDays(1), "yyyy-MM-dd") & "')" & Where &
            " GROUP BY YEAR(FechaComision), MONTH(FechaComision), id_vendedor, Nombres" &
            " ORDER BY Ejercicio, Mes, Nombres"

        ' The bounds match CargarComisiones, but these rows are grouped, so the banding below uses
        ' year and month instead of ColorizarLista.
        ModListview.ListViewLS(LstDetalle, ConsultaSQL, False, "", 0, -1)

        Dim clrMesPar As Color = Color.FromArgb(255, 243, 220)
        Dim clrMesImpar As Color = Color.White
        Dim ultimoMes As String = ""
        Dim alternar As Boolean = False
        For Each item As ListViewItem In LstDetalle.Items
            ' Columns 0 and 1 hold year and month. Each change of that pair flips the color, so a
            ' whole month block shares one color and the next month gets the other.
            Dim mesKey As String = item.SubItems(0).Text & "-" & item.SubItems(1).Text
            If mesKey <> ultimoMes Then
                alternar = Not alternar
                ultimoMes = mesKey
            End If
            item.BackColor = If(alternar, clrMesPar, clrMesImpar)
        Next
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub ColorizarLista()
        Dim clrA As Color = Color.FromArgb(235, 244, 255)
        Dim clrB As Color = Color.White
        Dim grupoActual As String = ""
        Dim alternar As Boolean = False
        For Each item As ListViewItem In LstDetalle.Items
            ' Rows keep one color while column 1 text repeats and switch at each change; values A,
            ' A, B, A give blue, blue, white, blue.
            Dim grupo As String = item.SubItems(1).Text
            If grupo <> grupoActual Then
                alternar = Not alternar
                grupoActual = grupo
            End If
            item.BackColor = If(alternar, clrA, clrB)
        Next
    End Sub

    Private Sub AbrirCalcular()
        Dim frm As New frmCalcularComisiones()
        frm.ShowDialog(Me)
        ' Reloads after the modal dialog closes so the list reflects whatever the calculation
        ' changed.
        CargarComisiones()
    End Sub

    Private Sub ExploraComisiones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        ' The default range runs from the first day of the current month through today.
        TxtDesde.Value = New DateTime(Now.Year, Now.Month, 1)
        TxtHasta.Value = Now.Date
        HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub ExploraComisiones_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        MyBase.Dispose()
    End Sub

    Private Sub ExploraComisiones_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter runs the same detail search as the search button.
            btnBuscar_Click(sender, e)
        End If
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        CargarComisiones()
    End Sub

    Private Sub btnResumen_Click(sender As Object, e As EventArgs) Handles btnResumen.Click
        CargarResumen()
    End Sub

    Private Sub btnCalcular_Click(sender As Object, e As EventArgs) Handles btnCalcular.Click
        AbrirCalcular()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim ClassExp As New xmlClassExport
        ' Exports the list exactly as shown, detail or summary, and the returned file path is then
        ' opened.
        Dim NewFile As String = ClassExp.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(NewFile)
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

End Class
