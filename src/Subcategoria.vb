' A modal dialog edits one tbl_subcategorias row: description, comments, an active flag and an
' image stored as bytes. Cargar fills the controls from an existing row and sets the hidden id.
' Guardar then sends one update, or an insert when no id was loaded. The image only moves through
' the picture box: ElegirImagen loads a file into it, QuitarImagen empties it, and BytesImagen
' converts whatever it holds when saving.
Imports MySql.Data.MySqlClient

Public Class Subcategoria
    Inherits Form

    ''' <summary>
    ''' Hidden holder for the loaded id. Empty text selects the insert branch in Guardar.
    ''' </summary>
    Private ReadOnly lblId As New Label With {.Visible = False}
    Private ReadOnly txtDesc As New TextBox With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 60}
    Private ReadOnly txtCom As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly chkEstado As New CheckBox With {.Text = "Activo", .Checked = True}
    Private ReadOnly pic As New PictureBox With {.BorderStyle = BorderStyle.FixedSingle, .SizeMode = PictureBoxSizeMode.Zoom}
    Private ReadOnly btnImg As New Button With {.Text = "Imagen…"}
    Private ReadOnly btnQuit As New Button With {.Text = "Quitar"}
    Private ReadOnly btnSave As New Button With {.Text = "Guardar"}

    Public Sub New()
        Text = "Subcategoría"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(470, 300)
        Font = New Font("Segoe UI", 9.0!)
        KeyPreview = True

        Dim lD As New Label With {.Text = "Descripción", .Location = New Point(16, 22), .AutoSize = True}
        txtDesc.SetBounds(130, 18, 320, 24)
        Dim lC As New Label With {.Text = "Comentarios", .Location = New Point(16, 58), .AutoSize = True}
        txtCom.SetBounds(130, 54, 320, 64)
        chkEstado.SetBounds(130, 126, 150, 24)
        Dim lI As New Label With {.Text = "Imagen", .Location = New Point(16, 164), .AutoSize = True}
        pic.SetBounds(130, 160, 130, 100)
        btnImg.SetBounds(270, 160, 95, 28)
        btnQuit.SetBounds(270, 194, 95, 28)
        btnSave.SetBounds(350, 262, 100, 30)
        AddHandler btnImg.Click, AddressOf ElegirImagen
        AddHandler btnQuit.Click, AddressOf QuitarImagen
        AddHandler btnSave.Click, AddressOf Guardar
        AddHandler KeyDown, Sub(s, e)
                                If e.KeyCode = Keys.Escape Then Close()
                            End Sub

        Controls.AddRange({lD, txtDesc, lC, txtCom, chkEstado, lI, pic, btnImg, btnQuit, btnSave, lblId})
        AcceptButton = btnSave
    End Sub

    Private Function BytesImagen() As Byte()
        Dim b As Byte() = Conexion.Imagen_Bytes(pic.Image)
        ' Replaces a Nothing result with an empty array, so the @myimage parameter always receives
        ' a byte array.
        If b Is Nothing Then Return New Byte() {}
        Return b
    End Function

    Public Sub Cargar(ID As Integer)
        Dim ds As DataSet = BDTools.CargaDS("select id, Descripcion, Comentarios, Imagen, Estado from tbl_subcategorias where id=" & ID)
        If ds.Tables(0).Rows.Count = 1 Then
            Dim row As DataRow = ds.Tables(0).Rows(0)
            lblId.Text = row("id").ToString()
            txtDesc.Text = row("Descripcion").ToString()
            txtCom.Text = row("Comentarios").ToString()
            ' Any failure while decoding the stored bytes is swallowed, and the form opens without
            ' a picture.
            Try
                ' TryCast yields Nothing for DBNull or any non-byte value, so those rows skip the
                ' image.
                Dim bytImage As Byte() = TryCast(row("Imagen"), Byte())
                If bytImage IsNot Nothing AndAlso bytImage.Length > 0 Then
                    pic.Image = Conexion.Bytes_Imagen(bytImage)
                End If
            Catch
            End Try
            ' Lower-casing accepts "1", "true" or "True" as active. Any other value leaves the box
            ' unticked.
            Dim v = row("Estado").ToString().ToLower()
            chkEstado.Checked = (v = "1" OrElse v = "true")
        End If
        ds.Dispose()
    End Sub

    Private Sub Guardar(sender As Object, e As EventArgs)
        If txtDesc.Text.Trim().Length = 0 Then
            MsgBox("Ingrese la descripción", MsgBoxStyle.Information, "Subcategoría") : txtDesc.Focus() : Return
        End If
        btnSave.Enabled = False
        Try
            Dim cmma As String
            If lblId.Text.Trim().Length = 0 Then
                ' The new id is computed in the statement as the highest existing id plus 1.
                ' IFNULL makes the first row in an empty table get id 1.
                cmma = "insert into tbl_subcategorias (id, Descripcion, comentarios, Imagen, Estado) select IFNULL(MAX(id),0)+1, @Dato1, @Dato2, @myimage, @Dato3 from tbl_subcategorias"
            Else
                ' Overwrites all four editable columns, including the image, so a removed picture
                ' is saved as the empty array from BytesImagen.
                cmma = "UPDATE tbl_subcategorias SET Descripcion=@Dato1,comentarios=@Dato2,imagen=@myimage,estado=@Dato3 where id=@id"
            End If
            Using cmm As New MySqlCommand(cmma, BDTools.cnMySQL)
                cmm.Parameters.AddWithValue("@Dato1", txtDesc.Text.Trim().ToUpper())
                cmm.Parameters.AddWithValue("@Dato2", txtCom.Text.Trim().ToUpper())
                cmm.Parameters.AddWithValue("@Dato3", IIf(chkEstado.Checked, 1, 0))
                cmm.Parameters.AddWithValue("@myimage", BytesImagen())
                cmm.Parameters.AddWithValue("@id", lblId.Text)
                cmm.ExecuteNonQuery()
            End Using
            MsgBox("Se guardó la información", MsgBoxStyle.Information, "Subcategoría")
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MsgBox("No se pudo guardar: " & ex.Message, MsgBoxStyle.Exclamation, "Subcategoría")
            btnSave.Enabled = True
        End Try
    End Sub

    Private Sub ElegirImagen()
        Using op As New OpenFileDialog With {.Filter = "Imágenes|*.bmp;*.gif;*.jpg;*.jpeg;*.png|Todos|*.*", .FilterIndex = 1}
            ' Sets only the path. The picture box loads the file from there, and BytesImagen later
            ' reads pic.Image.
            If op.ShowDialog() = DialogResult.OK Then pic.ImageLocation = op.FileName
        End Using
    End Sub

    Private Sub QuitarImagen()
        pic.Image = Nothing
    End Sub
End Class
