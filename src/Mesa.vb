''' <summary>
''' Edits one row of tbl_mesas. Cargar fills the area and state combos and then copies an existing
''' row into the controls, while Load fills only the combos when Tag is "Nuevo". Saving inserts when
''' LblId is empty and writes the new id back into LblId, so a later save updates that row.
''' </summary>
Public Class Mesa

    Private Sub Mesa_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        MyBase.Dispose()
    End Sub
    Public Sub Cargar(ByVal ID As Integer)
        Dim data As New DataSet
        ' The combos are filled before SelectedValue is set below, because a value can only be
        ' selected once the list holds it.
        Conexion.Cargar_Combo(DtArea, "Select id, Descripcion from tbl_areas WHERE activo=1 AND tipo=1 ORDER BY IFNULL(orden,id)")
        Conexion.Cargar_Combo(DtEstado, "Select id, estado from tbl_mesasestado")
        data = BDTools.CargaDS("select * from tbl_mesas where id=" & ID & "")
        ' Only an exact single match fills the controls; zero rows leaves them blank.
        If data.Tables(0).Rows.Count = 1 Then
            LblId.Text = data.Tables(0).Rows(0)(0).ToString
            TxtDato1.Text = data.Tables(0).Rows(0)(1).ToString
            Txtdato2.Text = data.Tables(0).Rows(0)(2).ToString
            DtArea.SelectedValue = data.Tables(0).Rows(0)(3).ToString

            DtEstado.SelectedValue = data.Tables(0).Rows(0)(4).ToString


        End If
        data.Dispose()
    End Sub

    Private Sub Mesa_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub


    Private Sub Mesa_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Me.Tag = "Nuevo" Then
            Conexion.Cargar_Combo(DtArea, "Select id, Descripcion from tbl_areas WHERE activo=1 AND tipo=1 ORDER BY IFNULL(orden,id)")
            Conexion.Cargar_Combo(DtEstado, "Select id, estado from tbl_mesasestado")
        End If

    End Sub


    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        If LblId.Text.Trim.Length = 0 Then

            ' Text is upper-cased and backslashes and single quotes are doubled before quoting, so
            ' O'Neil becomes 'O''NEIL'. Combo values go in unquoted.
            BDTools.UpdateRegistrosC("insert into tbl_mesas (Descripcion, Numero, id_Area, Estado) VALUES ('" & TxtDato1.Text.Trim.ToUpper.Replace("\", "\\").Replace("'", "''") & "', '" & Txtdato2.Text.Trim.ToUpper.Replace("\", "\\").Replace("'", "''") & "'," & DtArea.SelectedValue & ", " & DtEstado.SelectedValue & ")")
            ' LAST_INSERT_ID is read right after the insert so the label gets the new row's id.
            LblId.Text = Conexion.BuscarRegistro("SELECT LAST_INSERT_ID();", LblId)


        Else

            BDTools.UpdateRegistrosC("UPDATE tbl_mesas SET Descripcion='" & TxtDato1.Text.Trim.ToUpper.Replace("\", "\\").Replace("'", "''") & "',Numero='" & Txtdato2.Text.Trim.ToUpper.Replace("\", "\\").Replace("'", "''") & "', id_Area=" & DtArea.SelectedValue & ", estado=" & DtEstado.SelectedValue & " WHERE  id=" & LblId.Text & "  LIMIT 1")

        End If

    End Sub

End Class
