''' <summary>
''' Records cash movements against a cash-register session and shows its running totals. Carga picks
''' the session: the one whose id is in Lblid, or else the single open one (estado=0). It then fills
''' the header labels, sums cash, digital and expense amounts, and lists every detail row.
''' btnGuardar validates the inputs, inserts a movement through a stored procedure, and then re-runs
''' Carga. The income/expense option buttons reload the method combo by group, while Delete in the
''' list removes only rows paid with an active group-1 method.
''' </summary>
Public Class Gastos
    Private Sub Gastos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call Cargar_Combo(DtTipo, "select id, descripcion from tbl_tipcomp where facturacion=1 and id in('00','01','02','03') order by id")
    End Sub

    Private Sub CmdCancelar_Click(sender As Object, e As EventArgs)
        Me.Dispose()
    End Sub
    Public Sub Carga()
        btnGuardar.Enabled = False
        Dim vSql As String = "select * from tbl_cajah where estado=0"

        ' An empty id becomes 0, so the CDbl below cannot fail, and 0 selects the open-session
        ' query.
        If Lblid.Text.Trim.Length = 0 Then Lblid.Text = 0

        ' A positive id loads that exact session whether or not it is still open.
        If CDbl(Lblid.Text) > 0 Then
            vSql = "select * from tbl_cajah where id=" & Lblid.Text & ""
        End If
        Dim ds As New DataSet
        ds = CargaDS(vSql)

        ' The header is filled only when exactly one row comes back; with zero or several open
        ' sessions the labels keep their old values and Lblid stays as it was.
        If ds.Tables(0).Rows.Count = 1 Then

            Lblid.Text = ds.Tables(0).Rows(0)("id").ToString
            Lblfecha.Text = Format(CDate(ds.Tables(0).Rows(0)("Fecha").ToString), "dd/MM/yyyy")
            TxtMonto.Text = 0
            LblTotal.Text = ds.Tables(0).Rows(0)("Total")
            ' The next sequence number is the session's highest sec plus one, e.g. a max of 4
            ' gives 5, and a session with no details gives 1.
            LblSec.Text = BuscarDato("select ifnull((select max(sec) from tbl_cajad where id=" & CInt(Lblid.Text) & "),0)+1", 0)
        End If
        ds.Dispose()

        ' The signed-amount SQL expression is built once and reused by the three totals and the
        ' list, so the totals and rows use the same sign.
        Dim vSignoLog As String = CajaSigno.MontoConSigno("monto", "m")
        'Carga Detalles de Efectivos
        LblEfectivo.Text = BuscarDato("SELECT ifnull(sum(" & vSignoLog & "),0) Monto FROM (tbl_cajad d INNER JOIN  tbl_metodos m ON m.id=id_medio) where d.id=" & Lblid.Text & "  AND grupo=0 AND m.id =1", 0)
        ' Group-0 rows with method 1 count as cash and other group-0 methods as digital, while all
        ' group-1 rows count as expenses.
        LblDigital.Text = BuscarDato("SELECT ifnull(sum(" & vSignoLog & "),0) Monto FROM (tbl_cajad d INNER JOIN  tbl_metodos m ON m.id=id_medio) where d.id=" & Lblid.Text & "  AND grupo=0 AND m.id <>1", 0)
        LblGastos.Text = BuscarDato("SELECT ifnull(sum(" & vSignoLog & "),0) Monto FROM (tbl_cajad d INNER JOIN  tbl_metodos m ON m.id=id_medio) where d.id=" & Lblid.Text & "  AND grupo=1", 0)

        ' The first two columns, IdCaja and Sec, must stay in this position because the Delete
        ' handler reads them as Text and SubItems(1).
        ListViewLS(LstDeta, "select d.id IdCaja,Sec," & _
                    " CASE tipo WHEN 'AP' THEN 'AP - Apertura' " & _
                    "WHEN '01' THEN '01 - Factura' " & _
                    "WHEN '03' THEN '03 - Boleta' " & _
                    "WHEN '07' THEN '07 - N.Crédito' " & _
                    "WHEN '08' THEN '08 - N.Débito' " & _
                    "WHEN '50' THEN '50 - Pedido' ELSE tipo END tipo,serie,documento," & vSignoLog & " monto,m.id,descripcion,referencia from (tbl_cajad d inner join tbl_metodos m on m.id=id_medio)" & _
                    " where d.id=" & Lblid.Text & " ORDER BY d.id,d.id_tipmov,sec", False, "", 0, -1)
        ' Export is allowed only when the session has at least one detail row.
        If LstDeta.Items.Count > 0 Then btnExcel.Enabled = True Else btnExcel.Enabled = False
    End Sub

    Private Sub TxtMonto_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtMonto.KeyPress
        SoloNumeros(TxtMonto, sender, e)
    End Sub

    Private Sub TxtMonto_TextChanged(sender As Object, e As EventArgs) Handles TxtMonto.TextChanged
        If TxtMonto.Text.Trim.Length > 0 Then
            btnGuardar.Enabled = True
        Else
            btnGuardar.Enabled = False
            Exit Sub
        End If
        ' A zero amount disables saving, even though the text is not empty.
        If CDbl(TxtMonto.Text) > 0 Then
            btnGuardar.Enabled = True
        Else
            btnGuardar.Enabled = False
        End If
    End Sub

    Private Sub LstDeta_KeyDown(sender As Object, e As KeyEventArgs) Handles LstDeta.KeyDown

        If e.KeyCode = Keys.Delete AndAlso LstDeta.SelectedItems.Count > 0 Then
            If MessageBox.Show(Me, "Desea anular el Registro de todas formas?", "Prirorio Negocios", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                ' The row key is the session id plus sec, and the subquery limits deletion to
                ' active group-1 methods, so income rows survive even if selected.
                UpdateRegistrosC("delete from tbl_cajad where id=" & LstDeta.SelectedItems(0).Text & " and sec=" & LstDeta.SelectedItems(0).SubItems(1).Text & " and id_medio in(select id from tbl_metodos  where grupo=1 and estado=1)")


                ' Reloading recomputes the totals and the list after the delete.
                Carga()
            End If
        End If
    End Sub
    Private Sub TxtCorre_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtCorre.KeyPress
        SoloNumeros(TxtMonto, sender, e)
    End Sub
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Val returns 0 for non-numeric text, so a garbled id is rejected like a missing one.
        If Lblid.Text.Trim.Length = 0 OrElse Val(Lblid.Text) <= 0 Then
            MessageBox.Show(Me, "No hay una caja abierta", "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Document type "00" needs no series or correlative; every other type needs both.
        If DtTipo.SelectedValue <> "00" And TxtSerie.Text.Trim.Length = 0 Then
            MessageBox.Show(Me, "ERROR: Ingrese una serie de documento", "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If DtTipo.SelectedValue <> "00" And TxtCorre.Text.Trim.Length = 0 Then
            MessageBox.Show(Me, "ERROR: Ingrese un correlativo de documento", "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If Txtref.Text.Trim.Length = 0 Then
            MessageBox.Show(Me, "Ingrese una referencia para el documento", "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If DtTipo.SelectedValue <> "00" AndAlso TxtSerie.Text.Trim.Length = 0 Then

            MessageBox.Show(Me, "Ingrese una serie", "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If DtTipo.SelectedValue <> "00" AndAlso TxtCorre.Text.Trim.Length = 0 Then

            MessageBox.Show(Me, "Ingrese un correlativo", "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim vTipMov As Integer

        ' Movement type 1 means an outflow, and 0 means an inflow.
        If OptSalida.Checked = True Then
            vTipMov = 1
        Else
            vTipMov = 0
        End If

        Dim vMonto As Double = TxtMonto.Text
        Dim vUserLogueado As String = _usuarioLogueado.Replace("'", "''")
        Dim vReferencia As String = Txtref.Text.ToUpper.Replace("'", "''")
        ' Quotes are doubled in the text values, and the amount uses the invariant culture so that
        ' 12.5 is sent with a dot whatever the local decimal separator.
        Dim vSQL = "CALL sp_cajad_insertar(" & CInt(Lblid.Text) & ", " & vTipMov & ", '" & DtTipo.SelectedValue & "', '" & TxtSerie.Text.Replace("'", "''") & "', '" & TxtCorre.Text.Replace("'", "''") & "', " & vMonto.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & DtMetodo.SelectedValue & ", '" & vReferencia & "', '" & vUserLogueado & "', @sec_out)"

        UpdateRegistrosS(vSQL)
        ' The sequence label is refreshed right after the insert so the next number reflects the
        ' new row.
        LblSec.Text = BuscarDato("select ifnull((select max(sec) from tbl_cajad where id=" & CInt(Lblid.Text) & "),0)+1", 0)

        Carga()
        TxtMonto.Text = ""
        Txtref.Text = ""
        TxtSerie.Text = ""
        TxtCorre.Text = ""
        DtMetodo.Focus()
    End Sub

    Private Sub OptIngreso_CheckedChanged(sender As Object, e As EventArgs) Handles OptIngreso.CheckedChanged
        ' Income shows only active group-0 methods.
        Cargar_Combo(DtMetodo, "Select id ,descripcion from tbl_metodos where estado=1 AND grupo=0")
    End Sub

    Private Sub OptSalida_CheckedChanged(sender As Object, e As EventArgs) Handles OptSalida.CheckedChanged
        ' Expense shows only active group-1 methods, which are also the only ones the Delete key
        ' can remove.
        Cargar_Combo(DtMetodo, "Select id ,descripcion from tbl_metodos where estado=1 AND grupo=1")

    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        Dim xmlExport As New xmlClassExport()
        ' The list is exported to an XML file, and the returned path is then opened in a
        ' spreadsheet application.
        Dim rutaXML As String = xmlExport.ExportListView(LstDeta)
        ExcelXmlExporter.OpenWithSpreadsheetApp(rutaXML)
    End Sub
End Class
