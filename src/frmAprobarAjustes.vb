' Lists inventory adjustments in state PENDIENTE, shows the lines of the selected one, and lets a
' permitted user approve or reject it. On load, the permission check sets _puedeAprobar, which
' enables both action buttons and is checked again in each click handler; the pending list is then
' loaded. Selecting a row reads its Id cell and the justification kept in the row Tag, then fills
' the detail grid. Approving and rejecting both reload the list afterward, so the handled
' adjustment drops out of it. Cells are found by column name, so the names set in ConfigPend and
' ConfigDet must match those used when filling the grids.
Imports MySql.Data.MySqlClient

''' <summary>
''' Panel de aprobación de ajustes PENDIENTES.
''' Lista los ajustes, muestra su detalle, y permite APROBAR (ejecuta el
''' ajuste vía sp_ejecutar_ajuste) o RECHAZAR (queda registrado en
''' tbl_ajustes_inventario con el motivo).
''' Requiere rol APROBADOR_INVENTARIO, GERENCIA o ADMINISTRADOR; los usuarios
''' admin/root/administrador/system siempre pueden aprobar.
''' </summary>
Public Class frmAprobarAjustes

    ''' <summary>
    ''' Cached permission result; the False default keeps approval blocked until Load sets it.
    ''' </summary>
    Private _puedeAprobar As Boolean = False

    Public Sub New()
        InitializeComponent()
        AddHandler btnRefrescar.Click, Sub() CargarPendientes()
        AddHandler btnCerrar.Click, Sub() Me.Close()
        AddHandler btnAprobar.Click, AddressOf btnAprobar_Click
        AddHandler btnRechazar.Click, AddressOf btnRechazar_Click
        AddHandler gridPend.SelectionChanged, AddressOf gridPend_SelectionChanged
    End Sub

    Private Sub frmAprobarAjustes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try
        ' Computed once per opening of the form, so a role change only takes effect when the form
        ' is opened again.
        _puedeAprobar = UsuarioPuedeAprobar()
        btnAprobar.Enabled = _puedeAprobar
        btnRechazar.Enabled = _puedeAprobar
        If Not _puedeAprobar Then
            ' In read-only mode the list and detail still load; only the two action buttons stay
            ' disabled.
            lblTitulo.Text = "Ajustes pendientes (solo lectura — no tienes rol APROBADOR_INVENTARIO)"
        End If
        CargarPendientes()
    End Sub

    ' ============================================================
    '  PERMISO: si el user es admin/root/administrador/system se le
    '  deja aprobar; si no, debe tener un rol activo de aprobación
    '  en tbl_usuarios_roles.
    ' ============================================================
    Private Function UsuarioPuedeAprobar() As Boolean
        Try
            ' A Nothing user becomes an empty string, which returns False before any query runs.
            Dim u As String = If(BDTools._usuarioLogueado, "").Trim()
            If u.Length = 0 Then Return False
            ' The match ignores case after trimming, so " Admin " or "ROOT" returns True without
            ' querying roles.
            Dim adminsConocidos = New String() {"admin", "root", "administrador", "system"}
            For Each nombreAdmin In adminsConocidos
                If String.Equals(u, nombreAdmin, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            ' Single quotes in the user id are doubled inside the SQL literal. Only roles that are
            ' one of the three listed and have activo=1 are counted, and any count above zero
            ' grants approval.
            Dim cantRoles = Val(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_usuarios_roles " &
                "WHERE id_usuario='" & u.Replace("'", "''") & "' " &
                "AND rol IN ('APROBADOR_INVENTARIO','GERENCIA','ADMINISTRADOR') AND activo=1", 0))
            Return cantRoles > 0
        Catch
            ' Any failure, such as a database error, denies approval.
            Return False
        End Try
    End Function

    Private Sub CargarPendientes()
        ' Both grids and the justification are cleared first, so stale detail does not remain if
        ' the query fails.
        gridPend.Rows.Clear() : gridDet.Rows.Clear() : lblJustif.Text = ""
        Try
            ' Only PENDIENTE rows are returned, oldest request first. The LEFT JOIN keeps
            ' adjustments whose warehouse has no match, and their warehouse cell shows empty. The
            ' date arrives already formatted as text in dd/mm/yyyy hh:mm form.
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT a.id, al.descripcion almacen, a.clase, a.motivo, a.solicitante, " &
                "       DATE_FORMAT(a.fecha_solicitud,'%d/%m/%Y %H:%i') fecha, a.valor_total, a.justificacion " &
                "FROM tbl_ajustes_inventario a " &
                "LEFT JOIN tbl_almacenes al ON al.id=a.id_almacen " &
                "WHERE a.estado='PENDIENTE' ORDER BY a.fecha_solicitud")
            For Each r As DataRow In ds.Tables(0).Rows
                Dim idx As Integer = gridPend.Rows.Add()
                Dim row = gridPend.Rows(idx)
                row.Cells("Id").Value = r("id")
                row.Cells("Almacen").Value = r("almacen").ToString()
                row.Cells("Clase").Value = r("clase").ToString()
                row.Cells("Motivo").Value = r("motivo").ToString()
                row.Cells("Solicitante").Value = r("solicitante").ToString()
                row.Cells("Fecha").Value = r("fecha").ToString()
                ' Formatted with two decimals and group separators, so 1234.5 shows as 1,234.50 in
                ' a culture that uses a comma for grouping.
                row.Cells("Valor").Value = Convert.ToDecimal(r("valor_total")).ToString("N2")
                ' The justification has no column, so it rides in the row Tag and is read back
                ' when the row is selected.
                row.Tag = r("justificacion").ToString()
            Next
        Catch ex As Exception
            ' Errors are only logged; rows added before the failure stay in the grid.
            EventLogHelper.LogError("frmAprobarAjustes.CargarPendientes", ex)
        End Try
    End Sub

    Private Sub gridPend_SelectionChanged(sender As Object, e As EventArgs)
        gridDet.Rows.Clear()
        ' There may be no current row, for example after the list was cleared or came back empty.
        If gridPend.CurrentRow Is Nothing Then Return
        ' If() turns a missing Tag into an empty string before ToString runs.
        lblJustif.Text = "Justificación: " & If(gridPend.CurrentRow.Tag, "").ToString()
        Dim id = gridPend.CurrentRow.Cells("Id").Value
        If id Is Nothing Then Return
        Try
            ' The id is converted with CInt before being embedded, so only a number reaches the
            ' query. Lines come back in sec order.
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT d.id_articulo, a.Descripcion, d.cantidad, d.costo_unit, d.valor " &
                "FROM tbl_ajustes_inventario_detalle d " &
                "LEFT JOIN tbl_articulos a ON a.id=d.id_articulo " &
                $"WHERE d.id_ajuste={CInt(id)} ORDER BY d.sec")
            For Each r As DataRow In ds.Tables(0).Rows
                Dim idx As Integer = gridDet.Rows.Add()
                Dim row = gridDet.Rows(idx)
                ' A line whose article has no match shows its id followed by the dash and an empty
                ' description.
                row.Cells("Articulo").Value = $"{r("id_articulo")} — {r("Descripcion")}"
                ' Quantity uses three decimals, unit cost five and value two, so a quantity of 2.5
                ' shows as 2.500.
                row.Cells("Cantidad").Value = Convert.ToDecimal(r("cantidad")).ToString("N3")
                row.Cells("Costo").Value = Convert.ToDecimal(r("costo_unit")).ToString("N5")
                row.Cells("Valor").Value = Convert.ToDecimal(r("valor")).ToString("N2")
            Next
        Catch ex As Exception
            EventLogHelper.LogError("frmAprobarAjustes.detalle", ex)
        End Try
    End Sub

    Private Sub btnAprobar_Click(sender As Object, e As EventArgs)
        ' The flag is rechecked here as well as through the disabled button.
        If Not _puedeAprobar OrElse gridPend.CurrentRow Is Nothing Then Return
        Dim idAj As Integer = CInt(gridPend.CurrentRow.Cells("Id").Value)
        ' Any answer other than Yes aborts before the database is touched.
        If MessageBox.Show($"¿Aprobar y EJECUTAR el ajuste #{idAj}? Esto impactará el stock inmediatamente.",
                           "Confirmar aprobación",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        ' Starts as Nothing so the Catch block can tell whether a transaction was opened.
        Dim tx As MySqlTransaction = Nothing
        Try
            tx = DatabaseHelper.BeginTransaction()
            ' The estado='PENDIENTE' condition limits the state change to adjustments still
            ' pending.
            DatabaseHelper.ExecuteNonQuery(tx,
                "UPDATE tbl_ajustes_inventario SET estado='APROBADO', aprobador=@u, fecha_aprobacion=NOW() " &
                "WHERE id=@id AND estado='PENDIENTE'",
                New MySqlParameter("@u", BDTools._usuarioLogueado),
                New MySqlParameter("@id", idAj))
            ' The stored procedure runs in the same transaction, so if it fails, the APROBADO
            ' update is rolled back with it.
            DatabaseHelper.ExecuteNonQuery(tx, "CALL sp_ejecutar_ajuste(@id)",
                New MySqlParameter("@id", idAj))
            DatabaseHelper.CommitTransaction(tx)
            ' Cleared after commit so that an exception from the message or the reload does not
            ' try to roll back a committed transaction.
            tx = Nothing
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Ajuste #{idAj} aprobado y ejecutado — stock actualizado.",
                                                   MessageBoxEffects.MessageType.Hability)
            CargarPendientes()
        Catch ex As Exception
            Try
                ' Rollback errors are swallowed so the original exception is the one logged and
                ' shown.
                If tx IsNot Nothing Then DatabaseHelper.RollbackTransaction(tx)
            Catch
            End Try
            EventLogHelper.LogError("frmAprobarAjustes.Aprobar", ex, $"id={idAj}")
            MessageBox.Show("No se pudo aprobar/ejecutar el ajuste (revertido):" & vbCrLf & vbCrLf & ex.Message,
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnRechazar_Click(sender As Object, e As EventArgs)
        If Not _puedeAprobar OrElse gridPend.CurrentRow Is Nothing Then Return
        Dim idAj As Integer = CInt(gridPend.CurrentRow.Cells("Id").Value)
        ' InputBox returns an empty string on Cancel, so cancelling and a blank reason both abort.
        Dim motivo As String = InputBox("Motivo del rechazo:", "Rechazar ajuste #" & idAj)
        If String.IsNullOrWhiteSpace(motivo) Then Return
        Try
            ' Runs without a transaction. Backslashes and then quotes are doubled so the reason
            ' stays inside the MySQL string literal. Only a row still PENDIENTE changes.
            BDTools.UpdateRegistrosS("UPDATE tbl_ajustes_inventario SET estado='RECHAZADO', aprobador='" &
                BDTools._usuarioLogueado.Replace("'", "''") & "', fecha_aprobacion=NOW(), comentario_aprob='" &
                motivo.Replace("\", "\\").Replace("'", "''") & "' WHERE id=" & idAj & " AND estado='PENDIENTE'")
            ' The update's effect is confirmed by counting rows now RECHAZADO under this approver.
            ' Zero means the adjustment was no longer pending, so the user is warned and the list
            ' is refreshed.
            If Val(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_ajustes_inventario WHERE id=" & idAj &
                " AND estado='RECHAZADO' AND aprobador='" & BDTools._usuarioLogueado.Replace("'", "''") & "'", 0)) = 0 Then
                MessageBox.Show($"El ajuste #{idAj} ya no está pendiente; no se rechazó.", "NANO Invoice",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CargarPendientes()
                Return
            End If
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Ajuste #{idAj} rechazado.", MessageBoxEffects.MessageType.Warning)
            CargarPendientes()
        Catch ex As Exception
            EventLogHelper.LogError("frmAprobarAjustes.Rechazar", ex)
            MessageBox.Show("Error al rechazar: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the pending-list columns. Their Name values are the keys CargarPendientes and both
    ''' click handlers use, and full-row selection makes CurrentRow follow a click on any cell.
    ''' </summary>
    Private Sub ConfigPend()
        With gridPend
            .AllowUserToAddRows = False : .AllowUserToDeleteRows = False
            .ReadOnly = True : .RowHeadersVisible = False : .AutoGenerateColumns = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Id", .HeaderText = "ID", .Width = 45})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Almacen", .HeaderText = "Almacén", .Width = 160})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Clase", .HeaderText = "Tipo", .Width = 70})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Motivo", .HeaderText = "Motivo", .Width = 140})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Solicitante", .HeaderText = "Solicitante", .Width = 150})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Fecha", .HeaderText = "Fecha", .Width = 140})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Valor", .HeaderText = "Valor S/", .Width = 120})
        End With
    End Sub

    ''' <summary>
    ''' Builds the detail columns; their names must match the keys used in
    ''' gridPend_SelectionChanged.
    ''' </summary>
    Private Sub ConfigDet()
        With gridDet
            .AllowUserToAddRows = False : .AllowUserToDeleteRows = False
            .ReadOnly = True : .RowHeadersVisible = False : .AutoGenerateColumns = False
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Articulo", .HeaderText = "Artículo", .Width = 420})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Cantidad", .HeaderText = "Cantidad", .Width = 120})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Costo", .HeaderText = "Costo unit", .Width = 120})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Valor", .HeaderText = "Valor S/", .Width = 130})
        End With
    End Sub

End Class
