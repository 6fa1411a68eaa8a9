' Shows tax records in a docked list and edits one at a time in a modal dialog. The list shows
' each tbl_tax row with its factor from tbl_taxes and can be filtered by a description prefix.
' Loading the window, pressing Enter in the search box or clicking Buscar all run Buscar. Nuevo
' and double-click go through Editar, which opens an Impuesto dialog and refills the list when it
' closes. The dialog saves the tax row first, then, if it is marked as default, clears the default
' flag on every other row, and last writes its factor row.
Imports MySql.Data.MySqlClient

Public Class Impuestos
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private ReadOnly lst As New ListView
    Private ReadOnly txtBuscar As New ToolStripTextBox

    Public Sub New()
        Text = "Impuestos"
        ClientSize = New Size(560, 400)

        lst.View = View.Details
        lst.FullRowSelect = True
        lst.GridLines = True
        lst.HideSelection = False
        lst.Dock = DockStyle.Fill
        lst.Columns.Add("Id", 50)
        lst.Columns.Add("Descripción", 300)
        lst.Columns.Add("Factor %", 80)
        lst.Columns.Add("Por defecto", 90)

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
        ' Builds a prefix match: backslashes are doubled and single quotes doubled before the text
        ' goes inside the literal. For example, typing "IVA" gives " where t.Descripcion LIKE
        ' 'IVA%'".
        If txtBuscar.Text.Trim().Length > 0 Then w = " where t.Descripcion LIKE '" & txtBuscar.Text.Trim().Replace("\", "\\").Replace("'", "''") & "%'"
        ' The left join keeps taxes that have no tbl_taxes row, and COALESCE shows their factor as
        ' 0. Defecto appears as 'Sí' only when it equals 1 and is blank otherwise.
        ModListview.ListViewLS(lst, "select t.id, t.Descripcion, COALESCE(x.Factor,0) as Factor, case when t.Defecto=1 then 'Sí' else '' end as Defecto from tbl_tax t left join tbl_taxes x on x.id_taxes=t.id" & w & " order by t.id", False, "", 0, -1)
    End Sub

    Private Sub Editar(id As Integer)
        Dim d As New Impuesto()
        ' Any negative id, such as the -1 from NuevoClick, skips Cargar. The dialog then opens
        ' blank with an empty lblId, so Guardar inserts.
        If id >= 0 Then d.Cargar(id)
        d.ShowDialog(Me)
        d.Dispose()
        ' Refills the list after the dialog closes, whether it was saved or dismissed with Escape.
        Buscar()
    End Sub

    Private Sub NuevoClick()
        Editar(-1)
    End Sub

    Private Sub BuscarClick()
        Buscar()
    End Sub

    Private Sub ListaDobleClic()
        ' The first column holds t.id, so its text converts to the integer key that Cargar
        ' expects.
        If lst.SelectedItems.Count > 0 Then Editar(CInt(lst.SelectedItems(0).Text))
    End Sub

    Private Sub AlCargar()
        Buscar()
    End Sub

End Class

Public Class Impuesto
    Inherits Form


    ''' <summary>
    ''' Holds the id of the loaded record. Empty text means the record is new, and Guardar uses that
    ''' both to choose insert and to fetch the new id afterwards.
    ''' </summary>
    Private ReadOnly lblId As New Label With {.Visible = False}
    Private ReadOnly txtDesc As New TextBox With {.CharacterCasing = CharacterCasing.Upper, .MaxLength = 30}
    Private ReadOnly txtFactor As New TextBox
    Private ReadOnly chkDef As New CheckBox With {.Text = "Impuesto por defecto"}
    Private ReadOnly btnSave As New Button With {.Text = "Guardar"}

    Public Sub New()
        Text = "Impuesto"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(440, 190)
        Font = New Font("Segoe UI", 9.0!)
        KeyPreview = True

        Dim ld As New Label With {.Text = "Descripción", .Location = New Point(16, 22), .AutoSize = True}
        txtDesc.SetBounds(150, 18, 270, 24)
        Dim lf As New Label With {.Text = "Factor (%)", .Location = New Point(16, 56), .AutoSize = True}
        txtFactor.SetBounds(150, 52, 90, 24)
        txtFactor.TextAlign = HorizontalAlignment.Right
        Dim lp As New Label With {.Text = "%", .Location = New Point(246, 56), .AutoSize = True}
        chkDef.SetBounds(150, 92, 220, 24)
        btnSave.SetBounds(320, 146, 100, 30)

        Controls.AddRange({ld, txtDesc, lf, txtFactor, lp, chkDef, btnSave, lblId})
        AddHandler btnSave.Click, AddressOf Guardar
        AddHandler KeyDown, Sub(s, e)
                                If e.KeyCode = Keys.Escape Then Close()
                            End Sub
        AcceptButton = btnSave
    End Sub

    Public Sub Cargar(ID As Integer)
        ' Column 3 is the factor, with COALESCE turning a missing tbl_taxes row into 0. The fields
        ' are filled only when exactly one row matches.
        Dim ds As DataSet = BDTools.CargaDS("select t.id, t.Descripcion, t.Defecto, COALESCE(x.Factor,0) from tbl_tax t left join tbl_taxes x on x.id_taxes=t.id where t.id=" & ID)
        If ds.Tables(0).Rows.Count = 1 Then
            Dim row As DataRow = ds.Tables(0).Rows(0)
            lblId.Text = row(0).ToString()
            txtDesc.Text = row(1).ToString()
            ' Defecto is compared as text, so the box is ticked only for a value that prints as
            ' "1".
            chkDef.Checked = (row(2).ToString() = "1")
            ' Uses invariant culture and at most four decimals, so 18.0000 shows as "18" and 10.5
            ' shows as "10.5".
            txtFactor.Text = Convert.ToDecimal(row(3)).ToString("0.####", Globalization.CultureInfo.InvariantCulture)
        End If
        ds.Dispose()
    End Sub

    Private Sub Guardar(sender As Object, e As EventArgs)
        If txtDesc.Text.Trim().Length = 0 Then
            MsgBox("Ingrese la descripción", MsgBoxStyle.Information, "Impuesto") : txtDesc.Focus() : Return
        End If
        Dim fac As Decimal
        ' A comma becomes a dot so that "10,5" parses as 10.5 under invariant culture. An empty
        ' box saves a factor of 0.
        Dim fs As String = txtFactor.Text.Trim().Replace(",", ".")
        If fs.Length = 0 Then fs = "0"
        If Not Decimal.TryParse(fs, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, fac) Then
            MsgBox("El factor debe ser un número (ej. 18 o 10.5)", MsgBoxStyle.Information, "Impuesto") : txtFactor.Focus() : Return
        End If
        ' Stays disabled on success because the form closes. Only the Catch branch turns it back
        ' on.
        btnSave.Enabled = False
        Try
            Dim sql As String
            If lblId.Text.Trim().Length = 0 Then
                sql = "insert into tbl_tax (Descripcion, Defecto) VALUES (@d,@def)"
            Else
                sql = "update tbl_tax set Descripcion=@d, Defecto=@def where id=@id"
            End If
            Dim cmm As New MySqlCommand(sql, BDTools.cnMySQL)
            cmm.Parameters.AddWithValue("@d", txtDesc.Text.Trim().ToUpper())
            cmm.Parameters.AddWithValue("@def", IIf(chkDef.Checked, 1, 0))
            cmm.Parameters.AddWithValue("@id", lblId.Text)
            cmm.ExecuteNonQuery()
            cmm.Dispose()
            ' After an insert, reads the generated id back into lblId so that the default reset
            ' and the factor statements below target the new row.
            If lblId.Text.Trim().Length = 0 Then lblId.Text = Conexion.BuscarRegistro("SELECT LAST_INSERT_ID();", lblId)
            ' When this tax is the default, every other row gets Defecto=0, so after a save this
            ' row is the only one with the flag set.
            If chkDef.Checked Then BDTools.UpdateRegistrosC("update tbl_tax set Defecto=0 where id<>" & lblId.Text)
            Dim cmt As New MySqlCommand("update tbl_taxes set Factor=@f where id_taxes=@id", BDTools.cnMySQL)
            cmt.Parameters.AddWithValue("@f", fac)
            cmt.Parameters.AddWithValue("@id", lblId.Text)
            ' The number of affected rows decides the next step: 0 is taken as no factor row for
            ' this tax yet, so one is inserted below.
            Dim upd As Integer = cmt.ExecuteNonQuery()
            cmt.Dispose()
            If upd = 0 Then
                Dim cmi As New MySqlCommand("insert into tbl_taxes (id_taxes, Factor) VALUES (@id,@f)", BDTools.cnMySQL)
                cmi.Parameters.AddWithValue("@f", fac)
                cmi.Parameters.AddWithValue("@id", lblId.Text)
                cmi.ExecuteNonQuery()
                cmi.Dispose()
            End If
            MsgBox("Se guardó la información", MsgBoxStyle.Information, "Impuesto")
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' Shows the error and lets the user retry with the same input. The dialog stays open.
            MsgBox("No se pudo guardar: " & ex.Message, MsgBoxStyle.Exclamation, "Impuesto")
            btnSave.Enabled = True
        End Try
    End Sub
End Class
