' Edits one transport-company record in tbl_transp_empresas through a Windows form. CargarPorId
' fills the controls from a row, and LimpiarFormulario resets them for a new record. The save
' button validates, then inserts or updates depending on whether lblId holds a positive id. The
' optional tipo and ubigeo columns are probed once through information_schema and cached in two
' fields, and both the SQL text and the parameter list are built from those same flags. A validate
' button fetches company data for the RUC from an HTTP JSON service to fill name, address and
' ubigeo, and every change to the ubigeo box looks up its district description in vw_ubigeo.
Imports MySql.Data.MySqlClient
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions

Public Class TranspEmp

    ''' <summary>
    ''' Tri-state cache for whether the tipo column exists: -1 means not yet checked, 1 means
    ''' present and 0 means absent. HayColumnaTipo fills it on first use and keeps it for the life
    ''' of this form instance.
    ''' </summary>
    Private _hayTipo As Integer = -1
    ''' <summary>
    ''' Same tri-state cache as _hayTipo, for the ubigeo column, filled by HayColumnaUbigeo.
    ''' </summary>
    Private _hayUbi As Integer = -1

    Public Sub LimpiarFormulario()
        ' Emptying lblId is what makes the next save take the insert path in BtnGuardar_Click.
        lblId.Text = ""
        txtRUC.Text = ""
        txtRazonSocial.Text = ""
        txtDireccion.Text = ""
        txtRegistroMTC.Text = ""
        txtUbigeo.Text = ""
        ' Set after txtUbigeo is cleared; clearing it already fires TextChanged, which writes the
        ' same hint.
        lblUbiDesc.Text = "F2 para buscar el distrito"
        ChkActivo.Checked = True
        cboTipo.SelectedIndex = 1   ' Público con flota por defecto
        txtRUC.Enabled = True
    End Sub

    ' ================= TIPO DE TRANSPORTISTA =======================
    ' 0 = Propia (P), 1 = Público con flota (T), 2 = Agencia (A)
    ' =================================================================
    Private Function TipoSeleccionado() As String
        ' Maps the combo position to the one-letter code stored in the tipo column; any other
        ' index, including -1 when nothing is selected, falls to "T".
        Select Case cboTipo.SelectedIndex
            Case 0 : Return "P"
            Case 2 : Return "A"
            Case Else : Return "T"
        End Select
    End Function

    Private Sub SeleccionarTipo(codigo As String)
        ' Inverse of TipoSeleccionado: the code is null-coalesced, trimmed and upper-cased, so " p
        ' " selects index 0, while Nothing, "" or an unknown code selects index 1.
        Select Case (If(codigo, "")).Trim().ToUpper()
            Case "P" : cboTipo.SelectedIndex = 0
            Case "A" : cboTipo.SelectedIndex = 2
            Case Else : cboTipo.SelectedIndex = 1
        End Select
    End Sub

    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Validation runs first and may query the database for a duplicate RUC; the insert or
        ' update is attempted only when it passes.
        If ValidarCampos() Then
            Try
                Dim idActual As Integer
                ' An empty, non-numeric or zero lblId means a new record, e.g. "" fails TryParse
                ' and inserts, while "17" updates row 17.
                If Integer.TryParse(lblId.Text, idActual) AndAlso idActual > 0 Then
                    ActualizarTransportista(idActual)
                Else
                    InsertarTransportista()
                End If
                MessageBox.Show("Datos guardados correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Setting DialogResult before Close lets a caller that opened this form modally
                ' see that a save happened; on an exception the form stays open with the typed
                ' data.
                DialogResult = System.Windows.Forms.DialogResult.OK
                Close()
            Catch ex As Exception
                MessageBox.Show("Error al guardar: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub InsertarTransportista()
        Using cn As New MySqlConnection(BDTools.cnString)
            cn.Open()
            ' The flags are read before building the SQL and passed unchanged to
            ' AsignarParametros, so the column list and the parameter set match.
            Dim hayTipo As Boolean = HayColumnaTipo()
            Dim hayUbi As Boolean = HayColumnaUbigeo()
            ' With both optional columns present the text ends "..., Estado, tipo, ubigeo) VALUES
            ' (..., @Estado, @tipo, @ubigeo); SELECT LAST_INSERT_ID();", so the second statement
            ' returns the new id on the same connection.
            Dim query As String = "INSERT INTO tbl_transp_empresas (" _
                    & "RUC, RazonSocial, Direccion, RegistroMTC, Estado" _
                    & If(hayTipo, ", tipo", "") & If(hayUbi, ", ubigeo", "") & ") VALUES (" _
                    & "@RUC, @RazonSocial, @Direccion, @RegistroMTC, @Estado" _
                    & If(hayTipo, ", @tipo", "") & If(hayUbi, ", @ubigeo", "") & "); SELECT LAST_INSERT_ID();"
            Using cmd As New MySqlCommand(query, cn)
                AsignarParametros(cmd, hayTipo, hayUbi)
                Dim resultado = cmd.ExecuteScalar()
                If resultado IsNot Nothing AndAlso Not IsDBNull(resultado) Then
                    ' Storing the new id means another save from this same form would update
                    ' rather than insert again.
                    lblId.Text = Convert.ToInt32(resultado).ToString()
                Else
                    MessageBox.Show("No se pudo obtener el ID insertado.", "Advertencia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End Using
        End Using
    End Sub

    Private Sub ActualizarTransportista(id As Integer)
        Using cn As New MySqlConnection(BDTools.cnString)
            cn.Open()
            Dim hayTipo As Boolean = HayColumnaTipo()
            Dim hayUbi As Boolean = HayColumnaUbigeo()
            Dim query As String = "UPDATE tbl_transp_empresas SET " _
                    & "RUC = @RUC, RazonSocial = @RazonSocial, Direccion = @Direccion, " _
                    & "RegistroMTC = @RegistroMTC, Estado = @Estado" _
                    & If(hayTipo, ", tipo = @tipo", "") & If(hayUbi, ", ubigeo = @ubigeo", "") & " WHERE id = @id"
            Using cmd As New MySqlCommand(query, cn)
                AsignarParametros(cmd, hayTipo, hayUbi)
                ' @id is added after the shared parameters and is used only in the WHERE clause,
                ' so a missing row updates nothing and raises no error.
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Sub AsignarParametros(cmd As MySqlCommand, hayTipo As Boolean, hayUbi As Boolean)
        cmd.Parameters.AddWithValue("@RUC", txtRUC.Text.Trim())
        cmd.Parameters.AddWithValue("@RazonSocial", txtRazonSocial.Text.Trim())
        cmd.Parameters.AddWithValue("@Direccion", txtDireccion.Text.Trim())
        cmd.Parameters.AddWithValue("@RegistroMTC", txtRegistroMTC.Text.Trim())
        ' The active checkbox is stored as 1 or 0; CargarPorId reads it back by comparing with 1.
        cmd.Parameters.AddWithValue("@Estado", If(ChkActivo.Checked, 1, 0))
        If hayTipo Then
            cmd.Parameters.AddWithValue("@tipo", TipoSeleccionado())
        End If
        If hayUbi Then
            Dim u As String = txtUbigeo.Text.Trim()
            ' An empty ubigeo is written as NULL instead of an empty string; CObj gives both If
            ' branches the type Object.
            cmd.Parameters.AddWithValue("@ubigeo", If(u.Length = 0, DBNull.Value, CObj(u)))
        End If
    End Sub

    ' ================= COLUMNAS OPCIONALES =========================
    Private Function HayColumnaTipo() As Boolean
        ' The first call queries information_schema; a failed check also yields 0, which then
        ' stays cached for this instance.
        If _hayTipo < 0 Then _hayTipo = If(ExisteColumnaTransp("tipo"), 1, 0)
        Return _hayTipo = 1
    End Function

    Private Function HayColumnaUbigeo() As Boolean
        If _hayUbi < 0 Then _hayUbi = If(ExisteColumnaTransp("ubigeo"), 1, 0)
        Return _hayUbi = 1
    End Function

    Private Function ExisteColumnaTransp(col As String) As Boolean
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()
                ' DATABASE() limits the lookup to the schema the connection string selects, and
                ' COUNT(*) is 1 when the column exists and 0 otherwise.
                Using cmd As New MySqlCommand("SELECT COUNT(*) FROM information_schema.COLUMNS " & _
                        "WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_transp_empresas' AND COLUMN_NAME=@c", cn)
                    cmd.Parameters.AddWithValue("@c", col)
                    Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            ' Any connection or query error reports the column as absent, so saves then leave it
            ' out of the SQL.
            Return False
        End Try
    End Function

    ' F2 para buscar el ubigeo
    Private Sub txtUbigeo_KeyDown(sender As Object, e As KeyEventArgs) Handles txtUbigeo.KeyDown
        If e.KeyCode = Keys.F2 Then
            ' LastControl is assigned and Buscar.Tag set to "Ubigeot" before the modal dialog
            ' opens; e.Handled keeps F2 from reaching the text box.
            LastControl = txtUbigeo
            Buscar.Tag = "Ubigeot"
            Buscar.ShowDialog()
            e.Handled = True
        End If
    End Sub

    Private Sub txtUbigeo_TextChanged(sender As Object, e As EventArgs) Handles txtUbigeo.TextChanged
        ' Runs on every change, including each typed character and values set by CargarPorId or
        ' FijarUbigeoDesdeApi, so each change costs one query against vw_ubigeo.
        Dim u As String = txtUbigeo.Text.Trim()
        If u.Length = 0 Then
            lblUbiDesc.Text = "F2 para buscar el distrito"
            lblUbiDesc.ForeColor = Color.DimGray
            Return
        End If
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()
                ' A found id shows district, province and region joined with " - "; an id with no
                ' row gives a red not-found hint instead.
                Using cmd As New MySqlCommand( _
                        "SELECT CONCAT(Distrito,' - ',Provincia,' - ',Region) FROM vw_ubigeo WHERE id=@u LIMIT 1", cn)
                    cmd.Parameters.AddWithValue("@u", u)
                    Dim r = cmd.ExecuteScalar()
                    If r IsNot Nothing AndAlso Not IsDBNull(r) Then
                        lblUbiDesc.Text = r.ToString()
                        lblUbiDesc.ForeColor = Color.DimGray
                    Else
                        lblUbiDesc.Text = "Ubigeo no encontrado (usa F2)"
                        lblUbiDesc.ForeColor = Color.Firebrick
                    End If
                End Using
            End Using
        Catch
            ' On a database error the label is simply emptied and the typed code is kept.
            lblUbiDesc.Text = ""
        End Try
    End Sub

    ' Rellena el ubigeo desde la respuesta de la API.
    Private Sub FijarUbigeoDesdeApi(d As Dictionary(Of String, Object))
        ' Every error is swallowed, leaving txtUbigeo as it was; if neither stage below finds a
        ' match it is also left unchanged.
        Try
            ' A missing key or a null JSON value both become "", since Convert.ToString turns
            ' Nothing into an empty string.
            Dim ub As String = If(d.ContainsKey("ubigeo"), Convert.ToString(d("ubigeo")).Trim(), "")
            ' First stage: a 6-character numeric code is taken only if vw_ubigeo has that id; a
            ' 5-character value or one not in the view falls through to the name search.
            If ub.Length = 6 AndAlso IsNumeric(ub) Then
                Using cn As New MySqlConnection(BDTools.cnString)
                    cn.Open()
                    Using cmd As New MySqlCommand("SELECT COUNT(*) FROM vw_ubigeo WHERE id=@u", cn)
                        cmd.Parameters.AddWithValue("@u", ub)
                        If Convert.ToInt32(cmd.ExecuteScalar()) > 0 Then
                            ' Assigning the text raises TextChanged, which refreshes lblUbiDesc.
                            txtUbigeo.Text = ub
                            Return
                        End If
                    End Using
                End Using
            End If
            Dim distrito As String = If(d.ContainsKey("distrito"), Convert.ToString(d("distrito")).Trim(), "")
            Dim provincia As String = If(d.ContainsKey("provincia"), Convert.ToString(d("provincia")).Trim(), "")
            ' The service's departamento field is matched against the Region column of vw_ubigeo.
            Dim region As String = If(d.ContainsKey("departamento"), Convert.ToString(d("departamento")).Trim(), "")
            If distrito.Length > 0 Then
                Using cn As New MySqlConnection(BDTools.cnString)
                    cn.Open()
                    ' Only non-empty names add a condition, e.g. a district with no province gives
                    ' "WHERE Distrito=@d AND Region=@r LIMIT 1"; when names repeat, the first row
                    ' returned is used.
                    Dim sql As String = "SELECT id FROM vw_ubigeo WHERE Distrito=@d" _
                        & If(provincia.Length > 0, " AND Provincia=@p", "") _
                        & If(region.Length > 0, " AND Region=@r", "") & " LIMIT 1"
                    Using cmd As New MySqlCommand(sql, cn)
                        cmd.Parameters.AddWithValue("@d", distrito)
                        If provincia.Length > 0 Then cmd.Parameters.AddWithValue("@p", provincia)
                        If region.Length > 0 Then cmd.Parameters.AddWithValue("@r", region)
                        Dim r = cmd.ExecuteScalar()
                        If r IsNot Nothing AndAlso Not IsDBNull(r) Then
                            txtUbigeo.Text = r.ToString()
                        End If
                    End Using
                End Using
            End If
        Catch
        End Try
    End Sub

    Private Function ValidarCampos() As Boolean
        ' Checks stop at the first failure and focus the offending box; the duplicate query runs
        ' only after the format passes, e.g. "2060" stops at the 11-digit check.
        Dim ruc As String = txtRUC.Text.Trim()
        If String.IsNullOrWhiteSpace(ruc) Then
            MessageBox.Show("El RUC es obligatorio", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtRUC.Focus()
            Return False
        End If
        If Not System.Text.RegularExpressions.Regex.IsMatch(ruc, "^\d{11}$") Then
            MessageBox.Show("El RUC debe tener 11 dígitos numéricos", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtRUC.Focus()
            Return False
        End If
        If String.IsNullOrWhiteSpace(txtRazonSocial.Text) Then
            MessageBox.Show("La razón social es obligatoria", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtRazonSocial.Focus()
            Return False
        End If
        If RucDuplicado(ruc) Then
            MessageBox.Show("Ya existe un transportista registrado con el RUC " & ruc, "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtRUC.Focus()
            Return False
        End If
        Return True
    End Function

    ' True si ya existe OTRO transportista con el mismo RUC (distinto id)
    Private Function RucDuplicado(ruc As String) As Boolean
        ' For a new record lblId is empty, so TryParse leaves idActual at 0 and the query compares
        ' against every row whose id is not 0; when editing, the record's own row is excluded.
        Dim idActual As Integer
        Integer.TryParse(lblId.Text, idActual)
        Using cn As New MySqlConnection(BDTools.cnString)
            cn.Open()
            Dim query As String = "SELECT COUNT(*) FROM tbl_transp_empresas WHERE RUC = @RUC AND id <> @id"
            Using cmd As New MySqlCommand(query, cn)
                cmd.Parameters.AddWithValue("@RUC", ruc)
                cmd.Parameters.AddWithValue("@id", idActual)
                Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

    Private Sub txtRUC_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRUC.KeyPress
        ' Only digits and Backspace get through while typing; ValidarCampos still checks the
        ' format because the text can also come from CargarPorId.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not e.KeyChar = ChrW(Keys.Back) Then e.Handled = True
    End Sub

    ' Validar contra SUNAT (API pública de apis.net.pe) y llenar razón social,
    ' dirección y ubigeo.
    Private Sub btnValidar_Click(sender As Object, e As EventArgs) Handles btnValidar.Click
        Dim ruc As String = txtRUC.Text.Trim()
        ' The same 11-digit rule as ValidarCampos is applied before any network call.
        If Not System.Text.RegularExpressions.Regex.IsMatch(ruc, "^\d{11}$") Then
            MessageBox.Show("Ingresa un RUC válido de 11 dígitos.", "Validar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtRUC.Focus()
            Return
        End If
        ' The previous cursor is kept so Finally can restore it on every path, including
        ' exceptions.
        Dim oldCursor = Cursor
        Cursor = Cursors.WaitCursor
        Try
            Dim apiUrl As String = RucApiClient.BaseUrl() & "/v1/ruc?numero=" & ruc
            Using client As New HttpClient()
                client.DefaultRequestHeaders.Add("Accept", "application/json")
                ' Result waits for the reply before the handler continues.
                Dim response As HttpResponseMessage = client.GetAsync(apiUrl).Result
                ' A non-success status only shows a warning and leaves all fields as typed.
                If response.IsSuccessStatusCode Then
                    Dim responseBody As String = response.Content.ReadAsStringAsync().Result
                    Dim s As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseBody)
                    ' A reply counts as found only when it parses to a dictionary with a non-blank
                    ' nombre; name and address are upper-cased and trimmed before filling the
                    ' boxes.
                    If s IsNot Nothing AndAlso s.ContainsKey("nombre") AndAlso Not String.IsNullOrWhiteSpace(Convert.ToString(s("nombre"))) Then
                        txtRazonSocial.Text = Convert.ToString(s("nombre")).ToUpper().Trim()
                        If s.ContainsKey("direccion") Then
                            txtDireccion.Text = Convert.ToString(s("direccion")).ToUpper().Trim()
                        End If
                        ' Ubigeo is resolved last, and only after a name was found.
                        FijarUbigeoDesdeApi(s)
                    Else
                        MessageBox.Show("No se encontró información para ese RUC.", "Validar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    MessageBox.Show("No se pudo validar el RUC (el servicio de SUNAT no respondió). Puedes ingresar los datos a mano.", "Validar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al validar el RUC: " & ex.Message, "Validar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = oldCursor
        End Try
    End Sub

    Public Sub CargarPorId(id As Integer)
        Using cn As New MySqlConnection(BDTools.cnString)
            cn.Open()
            Dim query As String = "SELECT * FROM tbl_transp_empresas WHERE id = @id"
            Using cmd As New MySqlCommand(query, cn)
                cmd.Parameters.AddWithValue("@id", id)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        lblId.Text = reader("id").ToString()
                        txtRUC.Text = reader("RUC").ToString()
                        txtRazonSocial.Text = reader("RazonSocial").ToString()
                        txtDireccion.Text = reader("Direccion").ToString()
                        txtRegistroMTC.Text = reader("RegistroMTC").ToString()
                        ' Estado counts as active only when it converts to exactly 1.
                        ChkActivo.Checked = Convert.ToInt32(reader("Estado")) = 1
                        ' Reading a column absent from the SELECT * result throws, so tipo and
                        ' ubigeo each get their own Try with the defaults LimpiarFormulario uses:
                        ' index 1 and an empty ubigeo.
                        Try : SeleccionarTipo(reader("tipo").ToString()) : Catch : cboTipo.SelectedIndex = 1 : End Try
                        Try : txtUbigeo.Text = If(IsDBNull(reader("ubigeo")), "", reader("ubigeo").ToString()) : Catch : txtUbigeo.Text = "" : End Try
                    Else
                        ' When no row matches, the controls keep their previous values.
                        MessageBox.Show("No se encontró el transportista con ID: " & id, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End Using
            End Using
        End Using
    End Sub
End Class
