''' <summary>
''' Dialog where the user picks a warehouse and a zone: on load both text boxes get lookup helpers,
''' and on save each entry must parse as an integer, is kept in its matching property, and the
''' dialog closes with OK so the caller can read both.
''' </summary>
Public Class ArticuloZona
    Public Property IdAlmacen As String
    Public Property IdZona As String

    Private Sub ArticuloZona_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ConfigurarAutoComplete(TxtAlmacen, LblAlmacen, "tbl_almacenes", "Descripcion",
                              {"id", "Descripcion", "Direccion"}, Nothing, Nothing, "Estado=1", 4, False, False)

        ConfigurarAutoComplete(TxtZona, LblZona, "tbl_tomainventaz", "Descripcion",
                             {"id_Zona", "Zona"}, Nothing, Nothing, "Estado=1", 4, False, False)
    End Sub

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        ' Validation stops at the first bad field and leaves the dialog open, so nothing is
        ' returned.
        If Not Integer.TryParse(TxtAlmacen.Text, IdAlmacen) Then
            MessageBox.Show("Id Almacén inválido")
            Exit Sub
        End If

        If Not Integer.TryParse(TxtZona.Text, IdZona) Then
            MessageBox.Show("Id Zona inválido")
            Exit Sub
        End If

        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
