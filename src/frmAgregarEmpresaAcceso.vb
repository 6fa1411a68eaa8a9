''' <summary>
''' A modal dialog lets the user pick a company from the supplied DataTable and a user in that
''' company's database, and exposes the choice through read-only properties. Choosing a company
''' reloads the user list from that company's tbl_usuarios table. It then preselects the user whose
''' id matches the suggested user kept in Tag. The Agregar handler keeps the dialog open until both
''' choices are made. Combo positions are used as DataTable row positions, so the table's rows must
''' not be reordered while the dialog is open.
''' </summary>
Friend Class frmAgregarEmpresaAcceso
	Inherits Form

	Private WithEvents _cboEmpresa As ComboBox
	Private WithEvents _cboUsuario As ComboBox
	Private ReadOnly _empresas As DataTable

	Public ReadOnly Property IdEmpresa As String
		Get
			' Companies were added to the combo in row order, so SelectedIndex is also the row
			' index; -1 means nothing is chosen.
			If _cboEmpresa.SelectedIndex < 0 Then Return ""
			Return _empresas.Rows(_cboEmpresa.SelectedIndex)("id").ToString()
		End Get
	End Property

	Public ReadOnly Property NombreEmpresa As String
		Get
			If _cboEmpresa.SelectedIndex < 0 Then Return ""
			Return _empresas.Rows(_cboEmpresa.SelectedIndex)("Nombre").ToString()
		End Get
	End Property

	Public ReadOnly Property UsuarioLocal As String
		Get
			If _cboUsuario.SelectedItem Is Nothing Then Return ""
			' Items read "id  |  Nombres", so the trimmed text before the first pipe is the id,
			' e.g. "17  |  Ana" yields "17".
			Return _cboUsuario.SelectedItem.ToString().Split("|"c)(0).Trim()
		End Get
	End Property


	Public Sub New(empresas As DataTable, nombrePersona As String, usuarioSugerido As String)
		_empresas = empresas
		Me.Text = "Agregar empresa"
		Me.FormBorderStyle = FormBorderStyle.FixedDialog
		Me.StartPosition = FormStartPosition.CenterParent
		Me.MinimizeBox = False
		Me.MaximizeBox = False
		Me.ClientSize = New Size(430, 210)

		Dim lblTitulo As New Label() With {.Text = $"{nombrePersona} podrá entrar además a:", .Location = New Point(14, 14), .Size = New Size(400, 20)}
		lblTitulo.Font = New Font("Segoe UI", 9, FontStyle.Bold)

		Dim lblE As New Label() With {.Text = "Empresa:", .Location = New Point(14, 48), .Size = New Size(90, 20)}
		_cboEmpresa = New ComboBox() With {.Location = New Point(105, 45), .Size = New Size(305, 23), .DropDownStyle = ComboBoxStyle.DropDownList}
		For Each r As DataRow In empresas.Rows
			_cboEmpresa.Items.Add(r("Nombre").ToString())
		Next

		Dim lblU As New Label() With {.Text = "Entra como:", .Location = New Point(14, 86), .Size = New Size(90, 20)}
		_cboUsuario = New ComboBox() With {.Location = New Point(105, 83), .Size = New Size(305, 23), .DropDownStyle = ComboBoxStyle.DropDownList}

		Dim lblNota As New Label() With {.Text = "Conserva su misma contraseña; solo se suma la empresa a su lista de accesos.", .Location = New Point(14, 118), .Size = New Size(400, 32), .ForeColor = Color.Gray}

		Dim btnAgregar As New Button() With {.Text = "Agregar", .DialogResult = DialogResult.OK, .Location = New Point(240, 160), .Size = New Size(85, 30)}
		Dim btnCancelar As New Button() With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel, .Location = New Point(330, 160), .Size = New Size(85, 30)}
		AddHandler btnAgregar.Click, Sub(s, e)
										 If IdEmpresa = "" OrElse UsuarioLocal = "" Then
											 MessageBox.Show(Me, "Elija la empresa y el usuario con el que entra.", "Faltan datos", MessageBoxButtons.OK, MessageBoxIcon.Information)
											 ' Setting None cancels the close that the button's OK
											 ' DialogResult would otherwise trigger.
											 Me.DialogResult = DialogResult.None
										 End If
									 End Sub

		Me.Controls.AddRange(New Control() {lblTitulo, lblE, _cboEmpresa, lblU, _cboUsuario, lblNota, btnAgregar, btnCancelar})
		Me.AcceptButton = btnAgregar
		Me.CancelButton = btnCancelar

		Me.Tag = usuarioSugerido ' se reusa Tag para guardar el usuario sugerido
		' This fires SelectedIndexChanged, which reads Tag, so Tag must be set first; an empty
		' table leaves both lists empty.
		If _cboEmpresa.Items.Count > 0 Then _cboEmpresa.SelectedIndex = 0
	End Sub

	Private Sub _cboEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _cboEmpresa.SelectedIndexChanged
		' Clearing first means the previous company's users never remain, even when the selection
		' becomes -1.
		_cboUsuario.Items.Clear()
		If _cboEmpresa.SelectedIndex < 0 Then Return
		Dim bd As String = _empresas.Rows(_cboEmpresa.SelectedIndex)("BDNom").ToString()
		Try
			Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
				cn.Open()
				' BDNom is used as a schema identifier, and doubling backticks keeps it inside the
				' quoted name.
				Using cmd As New MySql.Data.MySqlClient.MySqlCommand($"SELECT id, Nombres FROM `{bd.Replace("`", "``")}`.tbl_usuarios ORDER BY Nombres", cn)
					Using r = cmd.ExecuteReader()
						While r.Read()
							_cboUsuario.Items.Add($"{r("id")}  |  {r("Nombres")}")
						End While
					End Using
				End Using
			End Using
		Catch ex As Exception
			' On a failed read the user list is emptied; with no user chosen, Agregar
			' keeps the dialog open.
			EventLogHelper.LogInfo("frmAgregarEmpresaAcceso: padron no leido", $"bd={bd} error={ex.Message}")
			_cboUsuario.Items.Clear()
			MessageBox.Show("No se pudo leer la lista de usuarios de la empresa elegida.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Return
		End Try
		' preselecciona el usuario coincidente con el sugerido
		Dim sug As String = If(Me.Tag, "").ToString().ToLower()
		For i As Integer = 0 To _cboUsuario.Items.Count - 1
			' The match is case-insensitive on the id part, so a suggestion of "JPerez" selects
			' "jperez  |  …"; the first match wins.
			If _cboUsuario.Items(i).ToString().Split("|"c)(0).Trim().ToLower() = sug Then
				_cboUsuario.SelectedIndex = i
				Return
			End If
		Next
		' Without a match the first user is chosen, so UsuarioLocal is empty only when the list is
		' empty.
		If _cboUsuario.Items.Count > 0 Then _cboUsuario.SelectedIndex = 0
	End Sub
End Class
