' Places an always-visible drop-down list over one grid row's expense-status cell so the status
' can be changed in place. The current status comes from the `_dtGastos` row at the same index. It
' is written into the cell, preselected in the list and used to color the cell. A new choice is
' saved through `_docGastoRepo` first, and only then copied to the table row, the cell text and
' the color. On failure the list is set back to the cell's old value, under a flag that keeps the
' handler from saving again.
Imports System.ComponentModel
Imports System.Web
Imports HtmlAgilityPack
Imports Microsoft.Win32
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports SourceGrid
Imports SourceGrid.Cells
Imports SourceGrid.Cells.Controllers
Imports SourceGrid.Cells.Editors
Imports UblLarsen.Ubl2.Udt
Imports WeifenLuo.WinFormsUI.Docking
Imports SourceGrid.Selection


Partial Public Class frmEditarOrdenCompra

    ' ===== Métodos agregados =====
    Private Sub WireInlineEstadoGasto(grid As Grid, rowIndex As Integer)
        Try
            ' Detectar la celda de Estado_Gasto
            Dim colEstado As Integer = -1
            If Not grid.Columns Is Nothing Then
                ' The columns are matched by name without regard to case, and the first match
                ' wins.
                For i As Integer = 0 To grid.ColumnsCount - 1
                    Dim dc = grid.Columns(i)
                    If dc IsNot Nothing AndAlso String.Equals(dc.Name, "Estado_Gasto", StringComparison.OrdinalIgnoreCase) Then
                        colEstado = i
                        Exit For
                    End If
                Next
            End If
            ' Index 6 is taken only when no column name matches.
            If colEstado < 0 Then colEstado = 6 ' Fallback

            Dim baseCell As Cells.Cell = TryCast(grid(rowIndex, colEstado), Cells.Cell)
            ' Both the cell and its `Views.Cell` view are needed, for the text and the background,
            ' so the method returns quietly without either.
            If baseCell Is Nothing Then Return
            Dim cellView As Views.Cell = TryCast(baseCell.View, Views.Cell)
            If cellView Is Nothing Then Return

            ' Obtener valor actual
            Dim estado As String = ""
            ' The grid row index is used directly as the DataTable row index. A missing table or
            ' an out-of-range index leaves the status empty.
            If rowIndex >= 0 AndAlso _dtGastos IsNot Nothing AndAlso rowIndex < _dtGastos.Rows.Count Then
                estado = _dtGastos.Rows(rowIndex)("estado_gasto").ToString()
            End If

            ' Dejar la celda en modo texto para evitar el editor combo global
            baseCell.Value = estado

            ' ComboBox simple siempre visible
            Dim combo As New System.Windows.Forms.ComboBox()
            ' `DropDownList` limits input to the four entries, so only these strings can reach the
            ' repository.
            combo.DropDownStyle = ComboBoxStyle.DropDownList
            Dim tam As Size = ObtenerTamanoCombo(colEstado, rowIndex)
            combo.Width = tam.Width
            combo.Height = tam.Height
            combo.Items.Add("Pendiente")
            combo.Items.Add("Aceptado")
            combo.Items.Add("Rechazado")
            combo.Items.Add("Aplicado")
            combo.Visible = True

            ' Seleccionar valor actual
            For i As Integer = 0 To combo.Items.Count - 1
                ' The match ignores case, so a stored "aceptado" selects index 1.
                If combo.Items(i).ToString().Equals(estado, StringComparison.OrdinalIgnoreCase) Then
                    combo.SelectedIndex = i
                    Exit For
                End If
            Next
            ' An empty or unknown status shows "Pendiente", while the cell text and color keep the
            ' stored value. No save runs, because the handler is not attached yet.
            If combo.SelectedIndex < 0 Then combo.SelectedIndex = 0

            ' Pintar fondo inicial
            cellView.BackColor = ColorEstadoGasto(estado)

            ' Evento de cambio inmediato
            Dim revirtiendo As Boolean = False
            ' The lambda captures `rowIndex`, `baseCell` and `cellView`, so each combo updates
            ' only its own row.
            AddHandler combo.SelectedIndexChanged, Sub(sender, e)
                                                       If revirtiendo Then Return
                                                       Try
                                                           Dim cb As System.Windows.Forms.ComboBox = CType(sender, System.Windows.Forms.ComboBox)
                                                           Dim nuevoEstado As String = cb.SelectedItem.ToString()
                                                           ' A failure to convert `id_gasto` lands in the Catch
                                                           ' like a failed save.
                                                           Dim idGasto As Integer = Convert.ToInt32(_dtGastos.Rows(rowIndex)("id_gasto"))
                                                           ' The store is updated before the table, cell and
                                                           ' color, so a failed save leaves them at the old
                                                           ' status and the combo is set back to it.
                                                           _docGastoRepo.ActualizarEstadoGasto(idGasto, nuevoEstado)
                                                           _dtGastos.Rows(rowIndex)("estado_gasto") = nuevoEstado
                                                           baseCell.Value = nuevoEstado
                                                           cellView.BackColor = ColorEstadoGasto(nuevoEstado)
                                                           MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, String.Format("Estado de gasto actualizado a {0}.", nuevoEstado), MessageBoxEffects.MessageType.Hability)
                                                       Catch ex As Exception
                                                           ' Failures are logged, the combo returns to the
                                                           ' previous status and the user is told.
                                                           EventLogHelper.LogError("EstadoGastoInline", ex, Nothing)
                                                           ' Resetting `SelectedIndex` raises
                                                           ' `SelectedIndexChanged` again; the flag makes that
                                                           ' call return at once.
                                                           revirtiendo = True
                                                           Try
                                                               ' `baseCell.Value` still holds the old status here,
                                                               ' because it is assigned only after a successful
                                                               ' save. For example, an old "Aceptado" gives index
                                                               ' 1.
                                                               Dim idxAnterior As Integer = combo.FindStringExact(Convert.ToString(baseCell.Value))
                                                               If idxAnterior < 0 Then idxAnterior = 0
                                                               combo.SelectedIndex = idxAnterior
                                                           Finally
                                                               ' The flag is cleared even if the reset throws, so
                                                               ' later choices still save.
                                                               revirtiendo = False
                                                           End Try
                                                           MessageBox.Show("No se pudo actualizar el estado del gasto.", "Estado de gasto", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                       End Try
                                                   End Sub

            ' Mantener absoluto dentro de la celda
            LayoutAbsolute(combo, baseCell)

        Catch ex As Exception
            ' Setup errors are logged here rather than passed to the caller.
            EventLogHelper.LogError("WireInlineEstadoGasto", ex)
        End Try
    End Sub
End Class
