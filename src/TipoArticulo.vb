' Lists article types in a docked window and edits them in a modal dialog, where each type is
' keyed by a short text code rather than a number. The list filters by description prefix and
' refreshes after every dialog. Editar passes the code from the selected row, and an empty code
' means a new type. In the dialog, _esNuevo starts true and is cleared only when Cargar finds the
' row. It decides both whether a duplicate check runs and whether Guardar inserts or updates.
Imports MySql.Data.MySqlClient

Public Class TipoArticulos
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private ReadOnly lst As New ListView
    Private ReadOnly txtBuscar As New ToolStripTextBox

    Public Sub New()
        Text = "Tipos de artículo"
        ClientSize = New Size(560, 400)

        lst.View = View.Details
        lst.FullRowSelect = True
        lst.GridLines = True
        lst.HideSelection = False
        lst.Dock = DockStyle.Fill
        lst.Columns.Add("Código", 110)
        lst.Columns.Add("Descripción", 400)

        Dim ts As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
        Dim bNew As New ToolStripButton("➕ Nuevo") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim bBus As New ToolStripButton("🔍 Buscar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        txtBuscar.AutoSize = False : txtBuscar.Width = 220
        ts.Items.Add(bNew) : ts.Items.Add(New ToolStripSeparator)
        ts.Items.Add(New ToolStripLabel("Descripción:")) : ts.Items.Add(txtBuscar) : ts.Items.Add(bBus)

        AddHandler bNew.Click, AddressOf NuevoClick
        AddHandler bBus.Click, AddressOf BuscarClick
        AddHandler txtBuscar.KeyDown, Sub(s, e)
                                          If e.KeyCode = Keys.Enter Then Buscar()
                                      End Sub
        AddHandler lst.DoubleClick, AddressOf ListaDobleClic

        Controls.Add(lst)
        Controls.Add(ts)
        AddHandler Load, AddressOf AlCargar
    End Sub

    Private Sub Buscar()
        Dim w As String = ""
        ' Escapes backslashes and quotes, then appends % for a prefix match on the description.
        If txtBuscar.Text.Trim().Length > 0 Then w = " where Descripcion LIKE '" & txtBuscar.Text.Trim().Replace("\", "\\").Replace("'", "''") & "%'"
        ModListview.ListViewLS(lst, "select id, Descripcion from tbl_tipart" & w & " order by id", False, "", 0, -1)
    End Sub

    Private Sub Editar(id As String)
        Dim d As New TipoArticulo()
        ' A blank code skips Cargar, leaving the dialog in new-record mode.
        If id.Trim().Length > 0 Then d.Cargar(id)
        d.ShowDialog(Me)
        d.Dispose()
        Buscar()
    End Sub

    Private Sub NuevoClick()
        Editar("")
    End Sub

    Private Sub BuscarClick()
        Buscar()
    End Sub

    Private Sub ListaDobleClic()
        ' The first column is the text code, passed unchanged as the key.
        If lst.SelectedItems.Count > 0 Then Editar(lst.SelectedItems(0).Text)
    End Sub

    Private Sub AlCargar()
        Buscar()
    End Sub

End Class

Public Class TipoArticulo
    Inherits Form


    ''' <summary>
    ''' Codes are at most two characters and are forced to upper case as they are typed.
    ''' </summary>
    Private ReadOnly txtCod As New TextBox With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 2}
    Private ReadOnly txtDesc As New TextBox With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 50}
    Private ReadOnly btnSave As New Button With {.Text = "Guardar"}
    ''' <summary>
    ''' True until Cargar loads an existing row. Guardar reads it to choose insert or update.
    ''' </summary>
    Private _esNuevo As Boolean = True

    Public Sub New()
        Text = "Tipo de artículo"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(430, 150)
        Font = New Font("Segoe UI", 9.0!)
        KeyPreview = True

        Dim lc As New Label With {.Text = "Código", .Location = New Point(16, 22), .AutoSize = True}
        txtCod.SetBounds(130, 18, 110, 24)
        Dim ld As New Label With {.Text = "Descripción", .Location = New Point(16, 58), .AutoSize = True}
        txtDesc.SetBounds(130, 54, 280, 24)
        btnSave.SetBounds(310, 106, 100, 30)
        AddHandler btnSave.Click, AddressOf Guardar
        AddHandler KeyDown, Sub(s, e)
                                If e.KeyCode = Keys.Escape Then Close()
                            End Sub

        Controls.AddRange({lc, txtCod, ld, txtDesc, btnSave})
        AcceptButton = btnSave
    End Sub

    Public Sub Cargar(ByVal ID As String)
        ' The code is a text key, so it is quoted, with backslashes and quotes escaped as in the
        ' list search.
        Dim ds As DataSet = BDTools.CargaDS("select id, Descripcion from tbl_tipart where id='" & ID.Replace("\", "\\").Replace("'", "''") & "'")
        If ds.Tables(0).Rows.Count = 1 Then
            txtCod.Text = ds.Tables(0).Rows(0).Item(0).ToString()
            txtDesc.Text = ds.Tables(0).Rows(0).Item(1).ToString()
            ' The code is the key in the update's where clause, so it is locked once a row has
            ' been loaded.
            txtCod.ReadOnly = True
            _esNuevo = False
        End If
        ds.Dispose()
    End Sub

    Private Sub Guardar(sender As Object, e As EventArgs)
        If txtCod.Text.Trim().Length = 0 Then
            MsgBox("Ingrese el código", MsgBoxStyle.Information, "Tipo de artículo") : txtCod.Focus() : Return
        End If
        If txtDesc.Text.Trim().Length = 0 Then
            MsgBox("Ingrese la descripción", MsgBoxStyle.Information, "Tipo de artículo") : txtDesc.Focus() : Return
        End If
        Dim cod As String = txtCod.Text.Trim().ToUpper()
        ' Pads a single digit with a leading zero: "5" becomes "05", while "A" and "12" stay as
        ' they are.
        If cod.Length = 1 AndAlso Char.IsDigit(cod(0)) Then
            cod = "0" & cod
            ' Writes the padded code back so the box shows the value that will be saved.
            txtCod.Text = cod
        End If
        ' Runs only for new records and counts rows with the same code. Any count above 0 stops
        ' the save before anything is written.
        If _esNuevo AndAlso Val(Conexion.BuscarDato("select count(*) from tbl_tipart where id='" & cod.Replace("\", "\\").Replace("'", "''") & "'", 0)) > 0 Then
            MsgBox("Ya existe un tipo con el código " & cod & ". Use otro código.", MsgBoxStyle.Information, "Tipo de artículo")
            txtCod.Focus() : Return
        End If
        btnSave.Enabled = False
        Try
            Dim sql As String
            If _esNuevo Then
                sql = "insert into tbl_tipart (id, Descripcion) VALUES (@id,@d)"
            Else
                sql = "update tbl_tipart set Descripcion=@d where id=@id"
            End If
            Dim cmd As New MySqlCommand(sql, BDTools.cnMySQL)
            cmd.Parameters.AddWithValue("@id", cod)
            cmd.Parameters.AddWithValue("@d", txtDesc.Text.Trim().ToUpper())
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            MsgBox("Se guardó la información", MsgBoxStyle.Information, "Tipo de artículo")
            DialogResult = DialogResult.OK
            Close()
        Catch ex As MySqlException When ex.Number = 1062
            ' txtCod already holds the padded code, so the message shows the value that was
            ' actually tried.
            MsgBox("Ya existe un tipo con el código " & txtCod.Text.Trim().ToUpper() & ". Use otro código.", MsgBoxStyle.Information, "Tipo de artículo")
            txtCod.Focus()
            btnSave.Enabled = True
        Catch ex As Exception
            MsgBox("No se pudo guardar: " & ex.Message, MsgBoxStyle.Exclamation, "Tipo de artículo")
            btnSave.Enabled = True
        End Try
    End Sub
End Class
