''' <summary>
''' Loads the detail lines of one receivable voucher into a grid, lets the user edit them and writes
''' each row back by voucher and sequence. Carga stores the voucher id in Tag, and the save handler
''' reads it back to reload after writing. Date cells are edited through one shared DateTimePicker
''' laid over the clicked cell. Deleting a row removes the record from the table at once, after
''' confirmation.
''' </summary>
Public Class EditarVoucherCobranza
    ''' <summary>
    ''' One picker serves every date cell; each click moves and resizes it.
    ''' </summary>
    Dim oDTP As New DateTimePicker


    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        For Each dt As DataGridViewRow In dtDetalle.Rows
            ' Rows whose sequence cell is empty, such as the grid's blank new row, are skipped.
            If dt.Cells(1).Value IsNot Nothing Then
                ' The dd/MM/yyyy date text becomes yyyy-MM-dd, and backslashes and quotes in the
                ' reference are doubled. The amount uses invariant culture, so 1234,5 becomes
                ' 1234.5 whatever the locale.
                UpdateRegistrosS("update tbl_cuentasxcobrard set tippag=" & dt.Cells(6).Value & ",fecha='" & Format(CDate(dt.Cells(5).Value), "yyyy-MM-dd") & "',referencia='" & Replace(Replace(CStr(dt.Cells(8).Value & ""), "\", "\\"), "'", "''") & "', monto=" & CDbl(dt.Cells(9).Value).ToString(System.Globalization.CultureInfo.InvariantCulture) & " where voucher=" & dt.Cells(0).Value & " and sec=" & dt.Cells(1).Value & "")
            End If
        Next
        ' Reloading shows the values as stored.
        Carga(CInt(Me.Tag))
    End Sub
    Public Sub Carga(ByVal Id As Integer)
        Dim dsT As New DataSet
        Dim oDs As New DataSet
        Me.Tag = Id
        oDs = CargaDS("SELECT id, descripcion FROM tbl_metodos WHERE grupo=0 AND estado=1")
        With Me.Forma
            .DataSource = oDs.Tables(0)
            .ValueMember = "id"
            .DisplayMember = "descripcion"
        End With
        dsT = CargaDS("select Voucher, Sec,tipdoc, id_terminal,id_venta, fecha, tippag,Cuenta,Referencia,Monto from tbl_cuentasxcobrard where voucher=" & Id & "")
        If dsT.Tables(0).Rows.Count > 0 Then
            ' The grid is cleared only when the voucher has rows, so a voucher with none leaves
            ' the previous rows showing.
            dtDetalle.Rows.Clear()
            For Each dt As DataRow In dsT.Tables(0).Rows

                ' Cells follow the SELECT column order that the save handler indexes by position.
                dtDetalle.Rows.Add(New Object() {dt(0), dt(1), dt(2), dt(3), dt(4), Format(CDate(dt(5).ToString), "dd/MM/yyyy"), CInt(dt(6)), dt(7), dt(8), Format(dt.Item(9), "###00.00")})
            Next
        End If
        dsT.Dispose()
        dtDetalle.Columns(9).DefaultCellStyle.Format = "N2"
        dtDetalle.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
    End Sub


    Private Sub dtDetalle_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dtDetalle.CellClick
        Dim iColumn As Integer = e.ColumnIndex
        Select Case iColumn
            Case 5
                dtDetalle.Controls.Add(oDTP)
                oDTP.Format = DateTimePickerFormat.Short
                ' set location of DateTimePicker
                Dim r As Rectangle
                r = dtDetalle.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
                oDTP.Size = New Size(r.Width, r.Height)
                oDTP.Location = New Point(r.X, r.Y)

                If dtDetalle.CurrentCell.Value IsNot Nothing Then
                    If IsDate(dtDetalle.CurrentCell.Value) Then
                        oDTP.Value = CDate(dtDetalle.CurrentCell.Value)
                    End If
                End If

                oDTP.Visible = True
                AddHandler oDTP.Leave, AddressOf oDTP_Leave
        End Select
    End Sub

    Private Sub oDTP_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        dtDetalle.CurrentCell.Value = Format(oDTP.Value, "dd/MM/yyyy")
    End Sub


    Private Sub grdDetalle_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dtDetalle.CellLeave
        ' Leaving any cell hides the picker.
        oDTP.Visible = False
    End Sub

    Private Sub dtDetalle_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtDetalle.CurrentCellDirtyStateChanged
        ' Committing on every change makes the new value reach Value without leaving the cell.
        dtDetalle.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub dtDetalle_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles dtDetalle.UserDeletingRow
        Dim result As DialogResult
        result = MessageBox.Show("¿Desea anular el registro de todas formas?", "Confirmar anulación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = DialogResult.Yes Then
            ' The record is deleted before the grid removes the row; answering No cancels both.
            UpdateRegistrosC("DELETE FROM tbl_cuentasxcobrard WHERE  voucher=" & e.Row.Cells(0).Value & " AND sec=" & e.Row.Cells(1).Value & " ;")
        Else
            e.Cancel = True
        End If
    End Sub
End Class
