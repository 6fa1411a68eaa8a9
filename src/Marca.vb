' Edits one row of tbl_marcas in a modal dialog. A caller may call Cargar before showing the form
' to fill the fields and the hidden id label. Guardar then updates that row, or inserts when the
' label is empty and leaves the id to the database. The picture is kept only as pic.Image:
' BytesImagen encodes it at save time and falls back to an empty array.
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

Public Class Marca
    Inherits Form

    ''' <summary>
    ''' Holds the loaded id; empty selects the insert statement in Guardar.
    ''' </summary>
    Private ReadOnly lblId As New Label With {.Visible = False}
    ''' <summary>
    ''' Typed text is upper-cased and capped at 60 characters.
    ''' </summary>
    Private ReadOnly txtDesc As New TextBox With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 60}
    Private ReadOnly txtCom As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly chkEstado As New CheckBox With {.Text = "Activo", .Checked = True}
    Private ReadOnly pic As New PictureBox With {.BorderStyle = BorderStyle.FixedSingle, .SizeMode = PictureBoxSizeMode.Zoom}
    Private ReadOnly btnImg As New Button With {.Text = "Imagen…"}
    Private ReadOnly btnQuit As New Button With {.Text = "Quitar"}
    Private ReadOnly btnSave As New Button With {.Text = "Guardar"}

    Sub New()
        Text = "Marca"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(470, 300)
        Font = New Font("Segoe UI", 9)
        ' KeyPreview lets the form-level KeyDown handler below see Escape even when a child
        ' control has focus.
        KeyPreview = True

        Dim lblDesc As New Label With {.Text = "Descripción", .Location = New Point(16, 22), .AutoSize = True}
        txtDesc.SetBounds(130, 18, 320, 24)

        Dim lblCom As New Label With {.Text = "Comentarios", .Location = New Point(16, 58), .AutoSize = True}
        txtCom.SetBounds(130, 54, 320, 64)

        chkEstado.SetBounds(130, 126, 150, 24)

        Dim lblImg As New Label With {.Text = "Imagen", .Location = New Point(16, 164), .AutoSize = True}
        pic.SetBounds(130, 160, 130, 100)
        btnImg.SetBounds(270, 160, 95, 28)
        btnQuit.SetBounds(270, 194, 95, 28)

        btnSave.SetBounds(350, 262, 100, 30)

        AddHandler btnImg.Click, Sub() AsignarImagen()
        AddHandler btnQuit.Click, Sub() QuitarImagen()
        AddHandler btnSave.Click, AddressOf Guardar
        AddHandler KeyDown, Sub(s, e)
                                If e.KeyCode = Keys.Escape Then Me.Close()
                            End Sub

        Controls.AddRange({lblDesc, txtDesc, lblCom, txtCom, chkEstado, lblImg, pic, btnImg, btnQuit, btnSave, lblId})
        AcceptButton = btnSave
    End Sub

    Private Function BytesImagen() As Byte()
        Dim bytes = Imagen_Bytes(pic.Image)
        ' A Nothing result from Imagen_Bytes is replaced by a zero-length array, so the parameter
        ' never carries Nothing.
        Return If(bytes Is Nothing, New Byte() {}, bytes)
    End Function

    Sub Cargar(ID As Integer)
        Dim ds = BDTools.CargaDS("select id, Descripcion, Comentarios, Imagen, Estado from tbl_marcas where id=" & ID)
        ' Only an exact single-row result fills the form; otherwise the fields and id stay blank
        ' and a save inserts.
        If ds.Tables(0).Rows.Count = 1 Then
            Dim dr = ds.Tables(0).Rows(0)
            lblId.Text = dr("id").ToString
            txtDesc.Text = dr("Descripcion").ToString
            txtCom.Text = dr("Comentarios").ToString
            Try
                Dim bytesX = TryCast(dr("Imagen"), Byte())
                ' A picture that fails to decode is skipped by the empty Catch, leaving the
                ' picture box empty while the other fields still load.
                If bytesX IsNot Nothing AndAlso bytesX.Length > 0 Then pic.Image = Bytes_Imagen(bytesX)
            Catch
            End Try
            Dim estado = dr("Estado").ToString.ToLower
            ' Active only for 1 or true in any case; a null Estado reads as empty text and
            ' unchecks the box.
            chkEstado.Checked = (estado = "1" OrElse estado = "true")
        End If
        ds.Dispose()
    End Sub

    Private Sub Guardar(sender As Object, e As EventArgs)
        If txtDesc.Text.Trim.Length = 0 Then
            MsgBox("Ingrese la descripción", vbInformation, "Marca")
            txtDesc.Focus() : Exit Sub
        End If
        ' Disabled so a second click can't run the command twice; it is re-enabled only when the
        ' save fails.
        btnSave.Enabled = False
        Try
            Dim sql As String
            If lblId.Text.Trim.Length = 0 Then
                ' No id column is listed, so the new row's id comes from the table itself.
                sql = "insert into tbl_marcas (Descripcion, comentarios, Imagen, Estado) VALUES (@Dato1,@Dato2,@myimage,@Dato3)"
            Else
                sql = "UPDATE tbl_marcas SET Descripcion=@Dato1,comentarios=@Dato2,imagen=@myimage,estado=@Dato3 where id=@Id"
            End If
            Using cmd As New MySqlCommand(sql, cnMySQL)
                cmd.Parameters.AddWithValue("@Dato1", txtDesc.Text.Trim.ToUpper)
                ' Comments are upper-cased here because, unlike the description box, their box
                ' does not force case.
                cmd.Parameters.AddWithValue("@Dato2", txtCom.Text.Trim.ToUpper)
                cmd.Parameters.AddWithValue("@Dato3", IIf(chkEstado.Checked, 1, 0))
                cmd.Parameters.AddWithValue("@myimage", BytesImagen)
                ' Added for both statements; only the update refers to it.
                cmd.Parameters.AddWithValue("@Id", lblId.Text)
                cmd.ExecuteNonQuery()
            End Using
            MsgBox("Se guardó la información", vbInformation, "Marca")
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox("No se pudo guardar: " & ex.Message, vbExclamation, "Marca")
            btnSave.Enabled = True
        End Try
    End Sub

    Private Sub AsignarImagen()
        Using ofd As New OpenFileDialog() With {.Filter = "Imágenes|*.bmp;*.gif;*.jpg;*.jpeg;*.png|Todos|*.*", .FilterIndex = 1}
            ' The chosen file is shown from its path and is encoded by BytesImagen only when
            ' saving.
            If ofd.ShowDialog() = DialogResult.OK Then pic.ImageLocation = ofd.FileName
        End Using
    End Sub

    Private Sub QuitarImagen()
        ' Only pic.Image is cleared, since this form keeps no other copy of the picture.
        pic.Image = Nothing
    End Sub
End Class
