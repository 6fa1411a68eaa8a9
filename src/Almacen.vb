''' <summary>
''' A Windows form for viewing and editing one row of tbl_almacenes. Cargar fills the controls from
''' the row with the given id and leaves that id in LblId. CmdSave then inserts a new row when LblId
''' is blank, or updates the row named by LblId. After an insert, the generated id is written back
''' to LblId, so any later save on the same form updates that row instead of inserting another.
''' Pressing Escape closes the form.
''' </summary>
Public Class Almacen
    Private Sub Almacen_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Public Sub Cargar(ByVal ID As Integer)

        Dim Ds As New DataSet
        Ds = BDTools.CargaDS("select * from tbl_almacenes where id=" & ID & "")

        ' Only an exact single match is copied into the controls; when no row matches, the
        ' controls keep whatever they held before. Values are read by column position (0 to 3 and
        ' 8), so reordering the table's columns would put the wrong data in each control.
        If Ds.Tables(0).Rows.Count = 1 Then
            'cargamos los datos del centro en los controles del formulario
            LblId.Text = Ds.Tables(0).Rows(0).Item(0).ToString()
            TxtAlm.Text = Ds.Tables(0).Rows(0).Item(1).ToString()
            TxtDir.Text = Ds.Tables(0).Rows(0).Item(2).ToString()
            TxtContact.Text = Ds.Tables(0).Rows(0).Item(3).ToString()
            ' The text of column 8 is converted to Boolean by Visual Basic's implicit conversion,
            ' so that column must hold text this conversion accepts.
            ChkEstado.Checked = Ds.Tables(0).Rows(0).Item(8).ToString()
        End If
        Ds.Dispose()

    End Sub

    Private Sub Almacen_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Key code 27 is Escape.
        If e.KeyCode = 27 Then
            Me.Close()
        End If
    End Sub

    Private Sub Almacen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load


    End Sub

    Private Sub CmdAceptar_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub CmdSalir_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' A blank or whitespace-only LblId means the form holds a new warehouse. All three text fields
    ''' are trimmed and upper-cased, and the checkbox is stored as 1 or 0, in both branches.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        '// comprobamos si estamos en modo alta.
        If Me.LblId.Text.Trim().Length = 0 Then
            '//insertamos el almacén y cargamos el id recuperado 
            UpdateRegistrosC("insert into tbl_almacenes (Descripcion, Direccion, Contacto, Estado) " &
                             "VALUES ('" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Me.TxtAlm.Text.Trim().ToUpper()) & "', " &
                             "'" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Me.TxtDir.Text.Trim().ToUpper()) & "', " &
                             "'" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Me.TxtContact.Text.Trim().ToUpper()) & "', " &
                             "" & IIf(Me.ChkEstado.Checked, 1, 0) & ")")
            ' The new id goes into LblId, so a second click on Save takes the update branch
            ' instead of inserting a duplicate.
            Me.LblId.Text = BuscarRegistro("SELECT LAST_INSERT_ID();", Me.LblId)

        Else
            '// comprobamos si estamos en modo edición.
            UpdateRegistrosC("UPDATE tbl_almacenes SET Descripcion='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Me.TxtAlm.Text.Trim().ToUpper()) & "'," &
                       "Direccion='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Me.TxtDir.Text.Trim().ToUpper()) & "'," &
                       "Contacto='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Me.TxtContact.Text.Trim().ToUpper()) & "', " &
                       "estado=" & IIf(Me.ChkEstado.Checked, 1, 0) &
                       " WHERE  id=" & Me.LblId.Text & "  LIMIT 1")

        End If
    End Sub

End Class
