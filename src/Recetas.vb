''' <summary>
''' Lists recipes with their cost and production figures in LstDetalle, filtered by the ID and
''' product text boxes, and opens the Receta form to create or edit one. Buscar builds the query
''' from the filters, fills the list and puts the row count in the title. It runs on load, on Enter
''' in either filter box, from the toolbar, on Ctrl+B and after a deletion. Deleting needs a
''' confirmation and a supervisor authorization dialog; detail rows are then removed before the
''' header, and the action is noted with the supervisor's identity.
''' </summary>
Public Class Recetas

    Public Sub Buscar()
        ' The toolbar is disabled while the list is refilled and enabled again at the end, so no
        ' other action starts mid-search.
        ActivaTools(False)

        Dim Criterios As String = ""
        ' Backslashes and single quotes are doubled so the typed text stays inside the quoted LIKE
        ' literal; IIf prefixes " AND" only when a criterion already exists.
        If TxtId.TextLength > 0 Then Criterios &= IIf(Len(Criterios) > 0, " AND", "") & String.Format(" r.id_articulo_prod LIKE '%{0}%'", TxtId.Text.Replace("\", "\\").Replace("'", "''"))
        ' Spaces become wildcards, so typing "pan dulce" gives '%pan%dulce%', which matches "Pan
        ' de leche dulce".
        If TxtNom.TextLength > 0 Then Criterios &= IIf(Len(Criterios) > 0, " AND", "") & String.Format(" a.Descripcion LIKE '%{0}%'", TxtNom.Text.Replace("\", "\\").Replace("'", "''").Replace(" ", "%"))

        ' Column order matters elsewhere: the first column (ID) is read from the selected item's
        ' Text when editing or deleting, and subitem 2 holds the product name. For example, a real
        ' unit cost of 1.10 against a standard of 1.00 gives (1.10-1.00)/1.00*100 = 10.0 %; a
        ' standard of 0 or less shows a dash instead of dividing. The real yield and waste
        ' averages count only productions with fecha_cierre set.
        Dim SQL As String = "SELECT r.id 'ID', r.id_articulo_prod 'Producto ID', a.Descripcion 'Producto', " &
            "       FORMAT(r.rendimiento,3) 'Rendimiento', r.unidad_medida 'UM', " &
            "       IFNULL(FORMAT(r.porciones,0),'') 'Porciones', IFNULL(r.unidad_porcion,'') 'Unidad porción', " &
            "       FORMAT(r.costo_real_total,2) 'Costo real S/', FORMAT(r.costo_real_unit,5) 'Por UM S/', " &
            "       FORMAT(r.costo_std_total,2) 'Costo std S/', " &
            "       CASE WHEN r.costo_std_unit>0 " &
            "            THEN CONCAT(FORMAT((r.costo_real_unit-r.costo_std_unit)/r.costo_std_unit*100,1),' %') " &
            "            ELSE '—' END 'Var costo %', " &
            "       IFNULL(FORMAT((SELECT AVG(p.cant_producida_real) FROM tbl_producciones p " &
            "               WHERE p.id_receta=r.id AND p.fecha_cierre IS NOT NULL),3),'— sin datos') 'Rend. real prom', " &
            "       IFNULL(CONCAT(FORMAT((SELECT AVG(CASE WHEN p.costo_total_real>0 THEN p.costo_merma_total/p.costo_total_real*100 END) " &
            "               FROM tbl_producciones p WHERE p.id_receta=r.id AND p.fecha_cierre IS NOT NULL),1),' %'),'—') 'Merma real %', " &
            "       CASE WHEN r.estado=1 THEN 'Activa' ELSE 'Inactiva' END 'Estado' " &
            "  FROM tbl_recetas r " &
            "  INNER JOIN tbl_articulos a ON a.id=r.id_articulo_prod"

        ' WHERE is added only when at least one filter produced a criterion.
        If Criterios.Length > 0 Then SQL &= " WHERE " & Criterios
        SQL &= " ORDER BY a.Descripcion"

        ModListview.ListViewLS(LstDetalle, SQL, False, "", 0, -1)
        ActivaTools(True)
        Dim hayFiltro As Boolean = (TxtId.TextLength > 0 OrElse TxtNom.TextLength > 0)
        ' The title reads, for example, "Recetas (12) · filtro activo" when either filter box has
        ' text.
        Me.Text = $"Recetas ({LstDetalle.Items.Count}){If(hayFiltro, " · filtro activo", "")}"
    End Sub

    Private Sub Busqueda_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtId.KeyDown, TxtNom.KeyDown
        ' SuppressKeyPress keeps the Enter key from also reaching the text box.
        If e.KeyCode = Keys.Enter Then e.SuppressKeyPress = True : Buscar()
    End Sub

    Public Sub Nuevo()
        ' Any open Receta form is closed first, so it is shown again with the new Tag.
        If Conexion.EstaAbierto(Receta) = True Then Receta.Close()
        Receta.Tag = "Nuevo"
        Receta.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    ' ══ Abre la receta seleccionada en modo Editar ══
    Private Sub EditarSeleccionado()
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Selecciona una receta de la lista.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        If Conexion.EstaAbierto(Receta) Then Receta.Close()
        Receta.Tag = "Editar"
        ' The recipe ID comes from the first column of the first selected row.
        Receta.IdRecetaEditar = CInt(LstDetalle.SelectedItems(0).Text)
        Receta.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        EditarSeleccionado()
    End Sub

    Private Sub Recetas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        HtmlString.FormBaccolor(Me)
        Buscar()
    End Sub

    Private Sub Recetas_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    Private Sub ActivaTools(opcion As Boolean)
        btnNuevo.Enabled = opcion
        btnBuscar.Enabled = opcion
        btnEditar.Enabled = opcion
        btnEliminar.Enabled = opcion
        btnExcel.Enabled = opcion
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Nuevo()
    End Sub
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Buscar()
    End Sub
    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        EditarSeleccionado()
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Selecciona la receta que quieres eliminar.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        Dim idReceta As String = LstDetalle.SelectedItems(0).Text
        Dim nomProd As String = LstDetalle.SelectedItems(0).SubItems(2).Text
        If MessageBox.Show($"¿Eliminar la receta de '{nomProd}' (ID {idReceta})?{Environment.NewLine}{Environment.NewLine}" &
                           "Se eliminarán también sus líneas de detalle. Las producciones ya registradas NO se borran.",
                           "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub

        ' ── Autorización obligatoria por supervisor (PIN) ──
        Dim supervisor As String = ""
        Try
            Using frm As New frmAutorizacion("ELIMINARRECETA", $"REC-{idReceta}", $"Eliminar receta de {nomProd}")
                ' Both a cancelled dialog and an OK without Autorizado end here; the Using block
                ' still disposes the dialog.
                If frm.ShowDialog(Me) <> DialogResult.OK OrElse Not frm.Autorizado Then Exit Sub
                supervisor = frm.SupervisorIdentificado
            End Using
        Catch ex As Exception
            ' The error is only logged, not shown to the user.
            EventLogHelper.LogError("Recetas.PIN", ex, Nothing)
        End Try

        ' supervisor stays empty when the authorization dialog throws, so an error there also stops
        ' the deletion.
        If String.IsNullOrEmpty(supervisor) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Eliminación cancelada: se requiere un PIN válido.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If

        ' The two deletes are separate calls; an exception in either skips the audit note and the
        ' refresh, and shows the error text instead.
        Try
            ' Detalle primero (FK), luego la cabecera.
            BDTools.UpdateRegistrosS($"DELETE FROM tbl_recetas_detalle WHERE id_receta={CInt(idReceta)}")
            BDTools.UpdateRegistrosS($"DELETE FROM tbl_recetas WHERE id={CInt(idReceta)}")
            ' ── Auditoría ──
            Try
                ' The same action code and REC-id reference given to the authorization dialog are
                ' recorded, marked as done. A failure here is swallowed, so it is not reported as
                ' a failed deletion.
                AutorizacionService.Anotar("ELIMINARRECETA", supervisor, $"REC-{idReceta}", $"Eliminó receta de {nomProd}", True)
            Catch
            End Try
            ' The list is refilled so the deleted recipe disappears and the count in the title
            ' updates.
            Buscar()
        Catch ex As Exception
            MessageBox.Show("Error al eliminar: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        Try
            Dim excel As New xmlClassExport
            ' ExportListView returns the exported file name, which is then opened in the
            ' spreadsheet application.
            Dim sNomArch As String = excel.ExportListView(LstDetalle)
            ExcelXmlExporter.OpenWithSpreadsheetApp(sNomArch)
        Catch ex As Exception
            MessageBox.Show("Error al exportar: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Recetas_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' KeyData must equal exactly Ctrl+B or Ctrl+N, so extra modifiers such as Shift do not
        ' trigger these shortcuts.
        If e.KeyData = (Keys.Control Or Keys.B) Then Me.Buscar()
        If e.KeyData = (Keys.Control Or Keys.N) Then Me.Nuevo()
    End Sub
End Class
