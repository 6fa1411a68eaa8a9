''' <summary>
''' Listado de cupones de consumo con su situación
''' (Vigente / Redimido / Vencido / Anulado) y el pasivo prepagado
''' en circulación. Solo consulta.
''' </summary>
Public Class frmReporteCupones
    Inherits Form

    ''' <summary>
    ''' Construir must run before Cargar, because Cargar writes to the labels, combo box and list
    ''' that Construir creates.
    ''' </summary>
    Public Sub New()
        ' Loaded in the constructor, so the figures are filled in before the form is shown.
        Construir() : Cargar()
    End Sub

    ''' <summary>
    ''' Builds every control in code, and assigns the lblPasivo, lblResumen, cboSituacion and lista
    ''' fields that Cargar fills; only the list is anchored, so it alone grows with the form.
    ''' </summary>
    Private Sub Construir()
        Text = "Cupones de consumo" : StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(860, 560) : BackColor = Color.White
        Font = New Font("Segoe UI", 9.75!) : MinimumSize = New Size(700, 460)

        Dim pnl As New Panel With {.Location = New Point(16, 16), .Size = New Size(828, 78),
            .BackColor = Color.FromArgb(240, 246, 252), .BorderStyle = BorderStyle.FixedSingle}
        Dim lt As New Label With {.Text = "Pasivo prepagado en circulación (ya cobrado, pendiente de consumo)",
            .Location = New Point(16, 12), .AutoSize = True, .ForeColor = Color.FromArgb(70, 90, 110)}
        lblPasivo = New Label With {.Location = New Point(16, 32), .Size = New Size(500, 40),
            .Font = New Font("Segoe UI", 22.0!, FontStyle.Bold), .ForeColor = Color.FromArgb(33, 118, 174)}
        pnl.Controls.AddRange(New Control() {lt, lblPasivo})

        lblResumen = New Label With {.Location = New Point(16, 104), .Size = New Size(828, 24),
            .Font = New Font("Segoe UI", 9.75!, FontStyle.Bold), .ForeColor = Color.FromArgb(60, 60, 60)}

        Dim lblS As New Label With {.Text = "Situación:", .Location = New Point(16, 140), .AutoSize = True}
        cboSituacion = New ComboBox With {.Location = New Point(90, 137), .Width = 160, .DropDownStyle = ComboBoxStyle.DropDownList}
        ' These strings are compared literally in Cargar's Select Case, so changing their spelling
        ' silently turns a filter into "Todas".
        cboSituacion.Items.AddRange(New Object() {"Todas", "VIGENTE", "REDIMIDO", "VENCIDO", "ANULADO"})
        ' The index is set before the handler is attached, so this selection does not start a load
        ' before the list exists.
        cboSituacion.SelectedIndex = 0
        AddHandler cboSituacion.SelectedIndexChanged, Sub() Cargar()
        Dim btnRef As New Button With {.Text = "Actualizar", .Location = New Point(264, 135), .Size = New Size(100, 28),
            .FlatStyle = FlatStyle.Flat}
        ' A refresh re-runs every query, so the CURDATE-based counts move to the new day without
        ' reopening the form.
        AddHandler btnRef.Click, Sub() Cargar()

        lista = New ListView With {.Location = New Point(16, 174), .Size = New Size(828, 370),
            .View = View.Details, .FullRowSelect = True, .GridLines = False,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        ' The eight columns must stay in the same order as the sub-items Cargar adds for each row.
        lista.Columns.Add("Código", 130) : lista.Columns.Add("Origen", 90)
        lista.Columns.Add("Valor", 80, HorizontalAlignment.Right) : lista.Columns.Add("Usado", 80, HorizontalAlignment.Right)
        lista.Columns.Add("Situación", 90) : lista.Columns.Add("Emitido", 90)
        lista.Columns.Add("Vence", 90) : lista.Columns.Add("Beneficiario", 160)

        Controls.AddRange(New Control() {pnl, lblResumen, lblS, cboSituacion, btnRef, lista})
    End Sub

    ''' <summary>
    ''' Runs three independent queries: the prepaid total, the whole-table summary and the filtered
    ''' list. The total counts only PREPAGADO coupons, while the Vigentes count includes every
    ''' origin.
    ''' </summary>
    Private Sub Cargar()
        Try
            ' —— Pasivo: prepagados cobrados, no vencidos, no redimidos
            Dim p = Conexion.BuscarDato("SELECT IFNULL(SUM(Limite),0) FROM tbl_cuponh WHERE Origen='PREPAGADO' AND Estado=0 AND (Vencimiento IS NULL OR Vencimiento>=CURDATE())", 0)
            ' Null or DBNull shows as 0.00.
            lblPasivo.Text = "S/ " & Format(CDbl(If(p Is Nothing OrElse IsDBNull(p), 0, p)), "#,##0.00")

            ' —— Resumen por estado
            Dim dr = DatabaseHelper.ExecuteQuery("SELECT " &
                " SUM(1) total, " &
                " SUM(Estado=0 AND (Vencimiento IS NULL OR Vencimiento>=CURDATE())) vigentes, " &
                " SUM(Estado=1) redimidos, " &
                " SUM(Estado=0 AND Vencimiento<CURDATE()) vencidos, " &
                " SUM(Estado=2) anulados, " &
                " IFNULL(SUM(CASE WHEN Estado=1 THEN utilizado ELSE 0 END),0) consumido " &
                "FROM tbl_cuponh")
            ' The summary always covers the whole table, whatever filter is chosen.
            If dr IsNot Nothing AndAlso dr.Rows.Count > 0 Then
                ' Each SUM(condition) counts rows where the condition is true. For example,
                ' Estado=0 with Vencimiento yesterday counts as vencido. The same coupon expiring
                ' today is still vigente, and a null Vencimiento is never vencido. On an empty
                ' table the counts come back null and show blank, while consumido shows 0.00
                ' through IFNULL.
                Dim r = dr.Rows(0)
                lblResumen.Text = $"Emitidos: {r("total")}   ·   Vigentes: {r("vigentes")}   ·   " &
                    $"Redimidos: {r("redimidos")} (S/ {CDbl(r("consumido")):#,##0.00} consumidos)   ·   " &
                    $"Vencidos: {r("vencidos")}   ·   Anulados: {r("anulados")}"
            End If

            ' —— Listado filtrado
            Dim where As String = ""
            ' "Todas" matches no case and leaves the query unfiltered.
            Select Case Convert.ToString(cboSituacion.SelectedItem)
                ' These conditions must stay in step with the CASE below, so the filter and the
                ' Situación column agree.
                Case "VIGENTE" : where = " WHERE Estado=0 AND (Vencimiento IS NULL OR Vencimiento>=CURDATE())"
                Case "REDIMIDO" : where = " WHERE Estado=1"
                Case "VENCIDO" : where = " WHERE Estado=0 AND Vencimiento<CURDATE()"
                Case "ANULADO" : where = " WHERE Estado=2"
            End Select
            ' The WHERE text comes only from the fixed strings above. At most 2000 rows are
            ' loaded, newest issue date first, with id_cupon breaking ties.
            Dim t = DatabaseHelper.ExecuteQuery(
                "SELECT id_cupon, Origen, Limite, utilizado, " &
                " CASE WHEN Estado=2 THEN 'ANULADO' WHEN Estado=1 THEN 'REDIMIDO' " &
                "      WHEN Vencimiento<CURDATE() THEN 'VENCIDO' ELSE 'VIGENTE' END AS Situacion, " &
                " Emitido, Vencimiento, IFNULL(beneficiario,'') beneficiario " &
                "FROM tbl_cuponh" & where & " ORDER BY Emitido DESC, id_cupon LIMIT 2000")
            ' Repainting is suspended while the list is refilled.
            lista.BeginUpdate()
            ' The Finally guarantees EndUpdate even if a row fails to convert. The list then keeps
            ' the rows added before the failure, and the exception reaches the outer Catch.
            Try
            lista.Items.Clear()
            If t IsNot Nothing Then
                For Each fila As DataRow In t.Rows
                    Dim item As New ListViewItem(Convert.ToString(fila("id_cupon")))
                    ' Any origin other than CORTESIA, in any casing, is shown as prepaid.
                    item.SubItems.Add(If(String.Equals(Convert.ToString(fila("Origen")), "CORTESIA", StringComparison.OrdinalIgnoreCase), "Cortesía", "Prepagado"))
                    ' CDbl throws on a null Limite or utilizado, which stops the fill at that row.
                    item.SubItems.Add(Format(CDbl(fila("Limite")), "#,##0.00"))
                    item.SubItems.Add(Format(CDbl(fila("utilizado")), "#,##0.00"))
                    ' The SQL label is kept so the colour switch below matches on exactly the same
                    ' text.
                    Dim st = Convert.ToString(fila("Situacion"))
                    item.SubItems.Add(st)
                    ' Dates are shown as day/month/year, and a null date leaves the cell empty.
                    item.SubItems.Add(If(IsDBNull(fila("Emitido")), "", Convert.ToDateTime(fila("Emitido")).ToString("dd/MM/yyyy")))
                    item.SubItems.Add(If(IsDBNull(fila("Vencimiento")), "", Convert.ToDateTime(fila("Vencimiento")).ToString("dd/MM/yyyy")))
                    item.SubItems.Add(Convert.ToString(fila("beneficiario")))
                    ' Redeemed rows keep the default colour.
                    Select Case st
                        Case "VIGENTE" : item.ForeColor = Color.FromArgb(30, 120, 30)
                        Case "VENCIDO" : item.ForeColor = Color.FromArgb(180, 120, 20)
                        Case "ANULADO" : item.ForeColor = Color.Gray
                    End Select
                    lista.Items.Add(item)
                Next
            End If
            Finally
                ' Balances the earlier BeginUpdate, so the list repaints again whether the fill
                ' finished or failed.
                lista.EndUpdate()
            End Try
        Catch ex As Exception
            ' Errors are only logged, and the labels keep their previous values.
            EventLogHelper.LogError("frmReporteCupones.Cargar", ex, Nothing)
        End Try
    End Sub

End Class
