' Provides a modal dialog that creates or edits one row of tbl_umedida, which holds a code, name,
' abbreviation, optional SUNAT code and three 0/1 flags. Calling Cargar before showing the form
' fills the controls from the database and switches the shared _esNuevo flag to edit mode. Guardar
' runs when the button is clicked or Enter is pressed. It checks the fields, pads one-digit codes,
' rejects a code or abbreviation already in use, and then runs a parameterized insert or update.
' On success it closes with DialogResult.OK.
Option Strict On
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

Public Class Umedida : Inherits Form

    Private ReadOnly txtCod, txtMedida, txtAbrev, txtSunat As New TextBox
    Private ReadOnly chkVol, chkPeso, chkEstado As New CheckBox
    Private ReadOnly btnSave As New Button
    ''' <summary>
    ''' Stays True unless Cargar finds exactly one row. It chooses between insert and update, and it
    ''' decides whether the duplicate-code check runs.
    ''' </summary>
    Private _esNuevo As Boolean = True

    Public Sub New()
        Me.Text = "Unidad de medida"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(440, 300)
        Me.Font = New Font("Segoe UI", 9.0F)
        ' Lets the form see keys before the focused control does, so the Escape handler below
        ' works even while a textbox has focus.
        Me.KeyPreview = True

        txtCod.CharacterCasing = CharacterCasing.Upper
        ' Two characters is enough for a padded numeric code such as "05", which Guardar builds.
        txtCod.MaxLength = 2
        txtMedida.MaxLength = 50
        txtAbrev.CharacterCasing = CharacterCasing.Upper
        txtAbrev.MaxLength = 3
        txtSunat.CharacterCasing = CharacterCasing.Upper
        txtSunat.MaxLength = 3
        chkVol.Text = "Obliga volumen"
        chkPeso.Text = "Obliga peso"
        chkEstado.Text = "Activo"
        chkEstado.Checked = True
        btnSave.Text = "Guardar"

        txtCod.SetBounds(150, 18, 100, 24)
        txtMedida.SetBounds(150, 50, 270, 24)
        txtAbrev.SetBounds(150, 82, 100, 24)
        txtSunat.SetBounds(150, 114, 100, 24)
        chkVol.SetBounds(150, 150, 200, 24)
        chkPeso.SetBounds(150, 178, 200, 24)
        chkEstado.SetBounds(150, 206, 200, 24)
        btnSave.SetBounds(320, 256, 100, 30)

        Me.Controls.AddRange(New Control() {
            New Label() With {.Text = "Código", .Location = New Point(16, 22), .AutoSize = True}, txtCod,
            New Label() With {.Text = "Medida", .Location = New Point(16, 54), .AutoSize = True}, txtMedida,
            New Label() With {.Text = "Abreviatura", .Location = New Point(16, 86), .AutoSize = True}, txtAbrev,
            New Label() With {.Text = "Código SUNAT", .Location = New Point(16, 118), .AutoSize = True}, txtSunat,
            chkVol, chkPeso, chkEstado, btnSave})

        AddHandler btnSave.Click, AddressOf Guardar
        AddHandler Me.KeyDown, Sub(s, e)
                                   If e.KeyCode = Keys.Escape Then Close()
                               End Sub
        ' Enter anywhere on the form runs Guardar.
        Me.AcceptButton = btnSave
    End Sub

    ''' <summary>
    ''' With zero or several matching rows nothing is loaded, and the form stays in new mode with
    ''' its defaults and an editable code.
    ''' </summary>
    Public Sub Cargar(ByVal ID As String)
        Dim ds As DataSet = CargaDS("select id, Medida, Abreviatura, Sunat, ObligarVolumen, ObligarPeso, estado from tbl_umedida where id='" & ID.Replace("'", "''") & "'")
        If ds.Tables(0).Rows.Count = 1 Then
            Dim r As DataRow = ds.Tables(0).Rows(0)
            txtCod.Text = r(0).ToString
            txtMedida.Text = r(1).ToString
            txtAbrev.Text = r(2).ToString
            txtSunat.Text = r(3).ToString
            ' A flag is checked only when the stored value prints as "1", so NULL or any other
            ' value leaves it unchecked.
            chkVol.Checked = (r(4).ToString = "1")
            chkPeso.Checked = (r(5).ToString = "1")
            chkEstado.Checked = (r(6).ToString = "1")
            ' The code is the key of the update's where clause, so it is locked once a row is
            ' loaded.
            txtCod.ReadOnly = True
            _esNuevo = False
        End If
        ds.Dispose()
    End Sub

    Private Sub Guardar(ByVal sender As Object, ByVal e As EventArgs)
        If txtCod.Text.Trim.Length = 0 Then
            MsgBox("Ingrese el código", MsgBoxStyle.Information, "Unidad de medida")
            txtCod.Focus() : Return
        End If
        If txtMedida.Text.Trim.Length = 0 Then
            MsgBox("Ingrese la medida", MsgBoxStyle.Information, "Unidad de medida")
            txtMedida.Focus() : Return
        End If
        If txtAbrev.Text.Trim.Length = 0 Then
            MsgBox("Ingrese la abreviatura (ej. KLS, UND)", MsgBoxStyle.Information, "Unidad de medida")
            txtAbrev.Focus() : Return
        End If

        Dim codigo As String = txtCod.Text.Trim.ToUpper
        ' A single digit gets a leading zero, so "5" becomes "05", while "A" stays "A". The padded
        ' value is written back so the user sees what is saved.
        If codigo.Length = 1 AndAlso Char.IsDigit(codigo(0)) Then
            codigo = "0" & codigo
            txtCod.Text = codigo
        End If

        ' Runs only in new mode, because in edit mode the code is locked and already belongs to
        ' this row.
        If _esNuevo AndAlso Val(BuscarDato("select count(*) from tbl_umedida where id='" & codigo.Replace("'", "''") & "'", 0)) > 0 Then
            MsgBox("Ya existe una unidad con el código " & codigo & ". Use otro código.", MsgBoxStyle.Information, "Unidad de medida")
            txtCod.Focus() : Return
        End If

        Dim abrev As String = txtAbrev.Text.Trim.ToUpper
        ' Excludes the row's own code, so editing unit "01" may keep its own abbreviation "KLS"
        ' but cannot take one used by another unit.
        If Val(BuscarDato("select count(*) from tbl_umedida where Abreviatura='" & abrev.Replace("'", "''") & "' and id<>'" & codigo.Replace("'", "''") & "'", 0)) > 0 Then
            MsgBox("Ya existe otra unidad con la abreviatura " & abrev & ". Use otra abreviatura.", MsgBoxStyle.Information, "Unidad de medida")
            txtAbrev.Focus() : Return
        End If

        ' Blocks a second click while the command runs. Only the error paths enable the button
        ' again, since success closes the form.
        btnSave.Enabled = False
        Try
            Dim sql As String = If(_esNuevo,
                "insert into tbl_umedida (id, Medida, Abreviatura, Sunat, ObligarVolumen, ObligarPeso, estado) VALUES (@id,@m,@a,@s,@v,@p,@e)",
                "update tbl_umedida set Medida=@m, Abreviatura=@a, Sunat=@s, ObligarVolumen=@v, ObligarPeso=@p, estado=@e where id=@id")
            Dim cmd As New MySqlCommand(sql, cnMySQL)
            cmd.Parameters.AddWithValue("@id", codigo)
            cmd.Parameters.AddWithValue("@m", txtMedida.Text.Trim)
            cmd.Parameters.AddWithValue("@a", abrev)
            ' A blank SUNAT code is stored as NULL, not as an empty string.
            cmd.Parameters.AddWithValue("@s", If(txtSunat.Text.Trim.Length = 0, CObj(DBNull.Value), txtSunat.Text.Trim.ToUpper))
            cmd.Parameters.AddWithValue("@v", IIf(chkVol.Checked, 1, 0))
            cmd.Parameters.AddWithValue("@p", IIf(chkPeso.Checked, 1, 0))
            cmd.Parameters.AddWithValue("@e", IIf(chkEstado.Checked, 1, 0))
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            MsgBox("Se guardó la información", MsgBoxStyle.Information, "Unidad de medida")
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch myEx As MySqlException When myEx.Number = 1062
            MsgBox("Ya existe una unidad con el código " & txtCod.Text.Trim.ToUpper & ". Use otro código.", MsgBoxStyle.Information, "Unidad de medida")
            txtCod.Focus()
            btnSave.Enabled = True
        Catch ex As Exception
            MsgBox("No se pudo guardar: " & ex.Message, MsgBoxStyle.Exclamation, "Unidad de medida")
            btnSave.Enabled = True
        End Try
    End Sub
End Class
