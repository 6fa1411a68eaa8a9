' Lists categories from tbl_categorias in a dockable window and edits one at a time in a modal
' dialog. Categorias fills its ListView through Buscar, which runs on load, on the search button
' and on Enter in the search box. Nuevo and a double-click both go through Editar, which opens
' Categoria, loads the row when the id is zero or more, and refreshes the list after the dialog
' closes. Categoria keeps the record's id in a hidden label: Cargar fills it, and Guardar inserts
' when it is empty and updates otherwise. Picture bytes read by Cargar are kept so a save can
' write them back.
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Windows.Forms

Public Class Categorias
    Inherits DockContent
    Private ReadOnly lst As New ListView
    Private ReadOnly txtBuscar As New ToolStripTextBox

    Sub New()
        Text = "Categorías" : Me.ClientSize = New Size(640, 420)

        lst.View = View.Details : lst.FullRowSelect = True : lst.GridLines = True : lst.HideSelection = False : lst.Dock = DockStyle.Fill
        lst.Columns.Add("Id", 60) : lst.Columns.Add("Descripción", 300) : lst.Columns.Add("Comentarios", 200) : lst.Columns.Add("Estado", 70)

        Dim ts As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
        Dim btnAdd As New ToolStripButton("➕ Nuevo") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim btnSearch As New ToolStripButton("🔍 Buscar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        txtBuscar.AutoSize = False : txtBuscar.Width = 220
        ts.Items.Add(btnAdd) : ts.Items.Add(New ToolStripSeparator) : ts.Items.Add(New ToolStripLabel("Descripción:")) : ts.Items.Add(txtBuscar) : ts.Items.Add(btnSearch)

        AddHandler btnAdd.Click, Sub() Editar(-1)
        AddHandler btnSearch.Click, Sub() Buscar()
        AddHandler txtBuscar.KeyDown, Sub(s, e) If e.KeyCode = Keys.Return Then Buscar()
        ' The first column holds the Id, so its text is parsed with CInt and handed to Editar;
        ' nothing happens without a selection.
        AddHandler lst.DoubleClick, Sub() If lst.SelectedItems.Count > 0 Then Editar(CInt(lst.SelectedItems(0).Text))

        ' The toolbar is added after the list because WinForms docks later-added controls first,
        ' so the toolbar takes the top edge and the Fill list gets the remaining space instead of
        ' sitting beneath it.
        Me.Controls.Add(lst) : Me.Controls.Add(ts)
        AddHandler Me.Load, Sub() Buscar()
    End Sub

    Private Sub Buscar()
        Dim where = ""
        ' Prefix match on the trimmed text: backslashes are doubled because MySQL treats them as
        ' escapes inside string literals, and single quotes are doubled. For the text o'b the
        ' clause becomes where Descripcion LIKE 'o''b%'. An empty box lists every row.
        If txtBuscar.Text.Trim.Length > 0 Then where = " where Descripcion LIKE '" & txtBuscar.Text.Trim.Replace("\", "\\").Replace("'", "''") & "%'"
        ListViewLS(lst, "select Id, Descripcion, Comentarios, Estado from tbl_categorias" & where & " order by id", False, "", 0, -1)
    End Sub

    Private Sub Editar(id As Integer)
        ' An id of -1, as passed by Nuevo, skips Cargar and leaves the hidden id empty, so Guardar
        ' inserts.
        Dim f As New Categoria : If id >= 0 Then f.Cargar(id)
        ' The list is refreshed after every close, whether the dialog saved or was cancelled.
        f.ShowDialog(Me) : f.Dispose() : Buscar()
    End Sub
End Class

Public Class Categoria
    Inherits Form
    ''' <summary>
    ''' Holds the loaded record id; empty means a new record and selects the insert path in Guardar.
    ''' </summary>
    Private ReadOnly lblId As New Label With {.Visible = False}
    Private ReadOnly txtDesc As New TextBox With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 60}
    Private ReadOnly txtCom As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly chkEstado As New CheckBox With {.Text = "Activo", .Checked = True}
    Private ReadOnly pic As New PictureBox With {.BorderStyle = BorderStyle.FixedSingle, .SizeMode = PictureBoxSizeMode.Zoom}
    Private ReadOnly btnImg As New Button With {.Text = "Imagen…"}
    Private ReadOnly btnQuit As New Button With {.Text = "Quitar"}
    Private ReadOnly btnSave As New Button With {.Text = "Guardar"}
    ''' <summary>
    ''' Raw Imagen column as read by Cargar; Nothing when the column was null or not a byte array.
    ''' </summary>
    Private bytesCargados As Byte()

    Sub New()
        Text = "Categoría" : FormBorderStyle = FormBorderStyle.FixedDialog : StartPosition = FormStartPosition.CenterParent : MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(470, 300) : Font = New Font("Segoe UI", 9) : KeyPreview = True

        Dim lblDesc As New Label With {.Text = "Descripción", .Location = New Point(16, 22), .AutoSize = True} : txtDesc.SetBounds(130, 18, 320, 24)
        Dim lblCom As New Label With {.Text = "Comentarios", .Location = New Point(16, 58), .AutoSize = True} : txtCom.SetBounds(130, 54, 320, 64) : chkEstado.SetBounds(130, 126, 150, 24)
        Dim lblImg As New Label With {.Text = "Imagen", .Location = New Point(16, 164), .AutoSize = True} : pic.SetBounds(130, 160, 130, 100) : btnImg.SetBounds(270, 160, 95, 28) : btnQuit.SetBounds(270, 194, 95, 28)
        btnSave.SetBounds(350, 262, 100, 30)

        AddHandler btnImg.Click, Sub() AsignarImagen()
        AddHandler btnQuit.Click, Sub() QuitarImagen()
        AddHandler btnSave.Click, AddressOf Guardar
        AddHandler KeyDown, Sub(s, e) If e.KeyCode = Keys.Escape Then Me.Close()

        Controls.AddRange({lblDesc, txtDesc, lblCom, txtCom, chkEstado, lblImg, pic, btnImg, btnQuit, btnSave, lblId}) : AcceptButton = btnSave
    End Sub

    ''' <summary>
    ''' No picture is sent as a zero-length array rather than Nothing. A stored picture that
    ''' could not be shown is sent back unchanged.
    ''' </summary>
    Private Function BytesImagen() As Byte()
        If pic.Image Is Nothing AndAlso bytesCargados IsNot Nothing Then Return bytesCargados
        Dim bytes = Imagen_Bytes(pic.Image) : Return If(bytes Is Nothing, New Byte() {}, bytes)
    End Function

    Sub Cargar(ID As Integer)
        Dim ds = BDTools.CargaDS("select id, Descripcion, Comentarios, Imagen, Estado from tbl_categorias where id=" & ID)
        ' Only an exact single-row result fills the form; for a missing id everything stays blank,
        ' so a later save inserts a new row.
        If ds.Tables(0).Rows.Count = 1 Then
            Dim dr = ds.Tables(0).Rows(0) : lblId.Text = dr("id").ToString : txtDesc.Text = dr("Descripcion").ToString : txtCom.Text = dr("Comentarios").ToString
            Try
                ' The bytes are kept before decoding so they survive a Bytes_Imagen failure, which
                ' the empty Catch swallows, leaving the picture box empty.
                Dim bytesX = TryCast(dr("Imagen"), Byte()) : bytesCargados = bytesX
                If bytesX IsNot Nothing AndAlso bytesX.Length > 0 Then pic.Image = Bytes_Imagen(bytesX)
            Catch
            End Try
            ' Estado counts as active only when it reads 1 or true in any case; 0, null (empty
            ' text) or anything else unchecks the box.
            Dim estado = dr("Estado").ToString.ToLower : chkEstado.Checked = (estado = "1" OrElse estado = "true")
        End If
        ds.Dispose()
    End Sub

    Private Sub Guardar(sender As Object, e As EventArgs)
        If txtDesc.Text.Trim.Length = 0 Then MsgBox("Ingrese la descripción", vbInformation, "Categoría") : txtDesc.Focus() : Exit Sub
        ' Disabled during the save so a second click can't run the command twice; it is re-enabled
        ' only on failure.
        btnSave.Enabled = False
        Try
            Dim sql As String
            If lblId.Text.Trim.Length = 0 Then
                ' The new id is one more than the highest id below 99: with ids 1, 2, 5 and 150 it
                ' becomes 6, and with no id below 99 IFNULL turns the null MAX into 0, giving 1.
                sql = "insert into tbl_categorias (id, Descripcion, comentarios, Imagen, Estado) select IFNULL(MAX(id),0)+1, @Dato1, @Dato2, @myimage, @Dato3 from tbl_categorias where id < 99"
            Else
                sql = "UPDATE tbl_categorias SET Descripcion=@Dato1,comentarios=@Dato2,imagen=@myimage,estado=@Dato3 where id=@Id"
            End If
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, cnMySQL)
                cmd.Parameters.AddWithValue("@Dato1", txtDesc.Text.Trim.ToUpper)
                cmd.Parameters.AddWithValue("@Dato2", txtCom.Text.Trim.ToUpper)
                cmd.Parameters.AddWithValue("@Dato3", IIf(chkEstado.Checked, 1, 0))
                cmd.Parameters.AddWithValue("@myimage", BytesImagen)
                ' Added for both statements; the insert does not refer to @Id, and in that case
                ' the text is empty.
                cmd.Parameters.AddWithValue("@Id", lblId.Text)
                cmd.ExecuteNonQuery()
            End Using
            ' Reached only after the command ran without an exception, so OK always means the row
            ' was written.
            MsgBox("Se guardó la información", vbInformation, "Categoría") : Me.DialogResult = DialogResult.OK : Me.Close()

        Catch ex As Exception
            MsgBox("No se pudo guardar: " & ex.Message, vbExclamation, "Categoría") : btnSave.Enabled = True
        End Try
    End Sub

    Private Sub AsignarImagen()
        Using ofd As New OpenFileDialog() With {.Filter = "Imágenes|*.bmp;*.gif;*.jpg;*.jpeg;*.png|Todos|*.*", .FilterIndex = 1}
            ' Once the chosen file is shown, pic.Image is no longer Nothing and BytesImagen
            ' encodes it rather than the stored bytes.
            If ofd.ShowDialog() = DialogResult.OK Then pic.ImageLocation = ofd.FileName
        End Using
    End Sub

    Private Sub QuitarImagen()
        ' Clearing bytesCargados as well is needed; otherwise BytesImagen would return the stored
        ' bytes again and the removal would not be saved.
        pic.Image = Nothing : bytesCargados = Nothing
    End Sub
End Class
