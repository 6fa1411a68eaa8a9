' Shows a fixed-size dialog for creating or editing one row of tbl_modelos: a brand picked from
' tbl_marcas, a description, comments, an active flag and an optional picture. The constructor
' builds and places every control and fills the brand list. A caller that wants to edit calls
' Cargar(ID) before showing the form, which puts the row id into the hidden lblId. Guardar reads
' lblId to choose INSERT or UPDATE, and on success sets DialogResult OK and closes. Pictures are
' turned to and from byte arrays by the Conexion helpers.
Imports MySql.Data.MySqlClient

Public Class Modelo
    Inherits Form

    ''' <summary>
    ''' Holds the id of the loaded row. Empty text means a new model, and Guardar relies on that to
    ''' choose INSERT over UPDATE.
    ''' </summary>
    Private ReadOnly lblId As New Label() With {.Visible = False}
    Private ReadOnly cboMarca As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtDesc As New TextBox() With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 50}
    Private ReadOnly txtCom As New TextBox() With {.Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly chkEstado As New CheckBox() With {.Text = "Activo", .Checked = True}

    Private ReadOnly pic As New PictureBox() With {
        .BorderStyle = BorderStyle.FixedSingle, .SizeMode = PictureBoxSizeMode.Zoom
    }
    Private ReadOnly btnImg As New Button() With {.Text = "Imagen…"}
    Private ReadOnly btnQuit As New Button() With {.Text = "Quitar"}
    Private ReadOnly btnSave As New Button() With {.Text = "Guardar"}

    Public Sub New()
        MyBase.New()

        Text = "Modelo"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(470, 340)
        Font = New Font("Segoe UI", 9)
        ' KeyPreview lets the form's KeyDown see Escape before the focused control does, so Escape
        ' closes the dialog from any field.
        KeyPreview = True

        Dim lblCbo As New Label() With {.Text = "Marca", .Location = New Point(16, 22), .AutoSize = True}
        cboMarca.SetBounds(130, 18, 320, 24)

        Dim lblDesc As New Label() With {.Text = "Descripción", .Location = New Point(16, 58), .AutoSize = True}
        txtDesc.SetBounds(130, 54, 320, 24)

        Dim lblCom As New Label() With {.Text = "Comentarios", .Location = New Point(16, 94), .AutoSize = True}
        txtCom.SetBounds(130, 90, 320, 64)

        chkEstado.SetBounds(130, 162, 150, 24)

        Dim lblImg As New Label() With {.Text = "Imagen", .Location = New Point(16, 200), .AutoSize = True}
        pic.SetBounds(130, 196, 130, 100)
        btnImg.SetBounds(270, 196, 95, 28)
        btnQuit.SetBounds(270, 230, 95, 28)
        btnSave.SetBounds(350, 302, 100, 30)

        AddHandler btnImg.Click, AddressOf ElegirImagen
        AddHandler btnQuit.Click, AddressOf QuitarImagen
        AddHandler btnSave.Click, AddressOf Guardar
        AddHandler KeyDown, Sub(s, e)
                                If e.KeyCode = Keys.Escape Then Close()
                            End Sub

        Controls.AddRange(New Control() {
            lblCbo, cboMarca, lblDesc, txtDesc, lblCom, txtCom, chkEstado,
            lblImg, pic, btnImg, btnQuit, btnSave, lblId
        })

        AcceptButton = btnSave

        ' A failed brand load is swallowed so the dialog still opens. The combo then has no
        ' SelectedValue, so Guardar refuses to save until a brand can be chosen.
        Try
            CargarMarcas()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Lists active brands plus the one whose id is idActual, so a model tied to a brand that is
    ''' now inactive still shows it. For example, editing a model of brand 7 with Estado=0 returns
    ''' all active brands plus brand 7.
    ''' </summary>
    Private Sub CargarMarcas(Optional idActual As Integer = -1)
        Dim ds = BDTools.CargaDS(
            $"select id, Descripcion from tbl_marcas where Estado=1 or id={idActual} order by Descripcion")

        ' DisplayMember and ValueMember are set before DataSource so the binding uses them as soon
        ' as the rows attach.
        cboMarca.DisplayMember = "Descripcion"
        cboMarca.ValueMember = "id"
        cboMarca.DataSource = ds.Tables(0)

        ' Only a new model gets the first brand preselected; when editing, Cargar sets the
        ' selection itself.
        If idActual < 0 AndAlso cboMarca.Items.Count > 0 Then
            cboMarca.SelectedIndex = 0
        End If
    End Sub

    Private Function BytesImagen() As Byte()
        Dim b = Conexion.Imagen_Bytes(pic.Image)
        If b Is Nothing Then Return {}
        Return b
    End Function

    ''' <summary>
    ''' Fills the form only when exactly one row matches; zero or several rows leave the fields
    ''' untouched and lblId empty.
    ''' </summary>
    Public Sub Cargar(ByVal ID As Integer)
        Dim ds = BDTools.CargaDS(
            $"select id, id_marca, Descripcion, Comentarios, Imagen, Estado from tbl_modelos where id={ID}")

        If ds.Tables(0).Rows.Count = 1 Then
            Dim r = ds.Tables(0).Rows(0)
            lblId.Text = r("id").ToString()
            ' Val yields 0 instead of throwing when id_marca is null or not numeric, e.g. ""
            ' becomes 0.
            Dim idMarca As Integer = CInt(Val(r("id_marca").ToString()))
            ' The list must be reloaded with this brand id before SelectedValue is set, or an
            ' inactive brand would be missing and the selection would not take.
            CargarMarcas(idMarca)
            cboMarca.SelectedValue = idMarca
            txtDesc.Text = r("Descripcion").ToString()
            txtCom.Text = r("Comentarios").ToString()
            Dim est As String
            ' TryCast gives Nothing for a null column, and a decode failure is swallowed, so the
            ' text fields still load without a picture.
            Try
                Dim myImage = TryCast(r("Imagen"), Byte())
                If myImage IsNot Nothing AndAlso myImage.Length > 0 Then
                    pic.Image = Conexion.Bytes_Imagen(myImage)
                End If
            Catch
            End Try

            ' Comparing as lower-case text accepts both a numeric 1 and a boolean True ("True"
            ' becomes "true").
            est = r("Estado").ToString().ToLower()
            chkEstado.Checked = (est = "1" OrElse est = "true")
        End If
        ds.Dispose()
    End Sub

    Private Sub Guardar(ByVal sender As Object, ByVal e As EventArgs)
        If cboMarca.SelectedValue Is Nothing Then
            MsgBox("Elija la marca del modelo", vbInformation, "Modelo")
            cboMarca.Focus()
            Exit Sub
        End If
        If txtDesc.Text.Trim().Length = 0 Then
            MsgBox("Ingrese la descripción", vbInformation, "Modelo")
            txtDesc.Focus()
            Exit Sub
        End If

        ' Disabled while writing to block a second click. It is re-enabled only on failure,
        ' because success closes the form.
        btnSave.Enabled = False
        Try
            Dim sql As String
            If lblId.Text.Trim().Length = 0 Then
                sql = "insert into tbl_modelos (id_marca, Descripcion, comentarios, Imagen, Estado) " &
                      "VALUES (@marca,@Dato1,@Dato2,@myimage,@Dato3)"
            Else
                sql = "UPDATE tbl_modelos SET id_marca=@marca,Descripcion=@Dato1,comentarios=@Dato2," &
                      "imagen=@myimage,estado=@Dato3 where id=@id"
            End If
            Using cmd As New MySqlCommand(sql, BDTools.cnMySQL)
                cmd.Parameters.AddWithValue("@marca", CInt(cboMarca.SelectedValue))
                cmd.Parameters.AddWithValue("@Dato1", txtDesc.Text.Trim().ToUpper())
                cmd.Parameters.AddWithValue("@Dato2", txtCom.Text.Trim().ToUpper())
                cmd.Parameters.AddWithValue("@Dato3", IIf(chkEstado.Checked, 1, 0))
                cmd.Parameters.AddWithValue("@myimage", BytesImagen())
                ' Added in both cases; only the UPDATE text uses @id.
                cmd.Parameters.AddWithValue("@id", lblId.Text)
                cmd.ExecuteNonQuery()
            End Using
            MsgBox("Se guardó la información", vbInformation, "Modelo")
            ' Lets a caller that used ShowDialog know the row was saved.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MsgBox("No se pudo guardar: " & ex.Message, vbExclamation, "Modelo")
            btnSave.Enabled = True
        End Try
    End Sub

    Private Sub ElegirImagen() ' btnImg.Click
        Using dlg As New OpenFileDialog() With {
            .Filter = "Imágenes|*.bmp;*.gif;*.jpg;*.jpeg;*.png|Todos|*.*",
            .FilterIndex = 1
        }
            If dlg.ShowDialog() = DialogResult.OK Then
                ' The PictureBox loads the file from the path, and BytesImagen later reads
                ' pic.Image to build the bytes that are stored.
                pic.ImageLocation = dlg.FileName
            End If
        End Using
    End Sub

    Private Sub QuitarImagen() ' btnQuit.Click
        ' After clearing, the next Guardar stores what BytesImagen returns for no image, which
        ' replaces the stored picture on UPDATE.
        pic.Image = Nothing
    End Sub

End Class
