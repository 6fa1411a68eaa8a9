' Lets the user create or edit one supplier row in tbl_oc_proveedores through a form, and hands
' the saved record back to the caller. The parameterless constructor prepares the controls and
' proposes the next PROV-nnnn code. The integer constructor then switches to edit mode and loads
' the row into _proveedor and the controls. Saving runs ValidarDatos, then inserts or updates
' inside a TransactionScope, reloads the row into _proveedor, and closes with DialogResult.OK so
' the caller can read the Guardado properties. Key and text handlers keep the credit fields
' numeric and non-empty, and a RUC lookup can prefill the name and address from an external
' service.
Imports System.ComponentModel

Public Class frmEditarProveedor
    ''' <summary>
    ''' Holds the record last loaded from the database, or the form-built fallback after an insert;
    ''' it stays Nothing for a new supplier until a save succeeds.
    ''' </summary>
    Private _proveedor As Proveedores
    ''' <summary>
    ''' True until the edit constructor clears it; it decides between INSERT and UPDATE and whether
    ''' the duplicate check excludes the current row.
    ''' </summary>
    Private _esNuevo As Boolean = True

    Public ReadOnly Property ProveedorGuardado As Proveedores
        Get
            Return _proveedor
        End Get
    End Property

    ''' <summary>
    ''' Yields 0 when nothing was loaded or saved, for example when a new-supplier dialog is
    ''' cancelled.
    ''' </summary>
    Public ReadOnly Property IdProveedorGuardado As Integer
        Get
            Return If(_proveedor IsNot Nothing, _proveedor.IdProveedor, 0)
        End Get
    End Property

    Public ReadOnly Property NombreProveedorGuardado As String
        Get
            Return If(_proveedor IsNot Nothing, _proveedor.Nombre, "")
        End Get
    End Property

    Public ReadOnly Property CodigoProveedorGuardado As String
        Get
            Return If(_proveedor IsNot Nothing, _proveedor.CodigoProveedor, "")
        End Get
    End Property

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InicializarControles()
    End Sub

    ''' <summary>
    ''' Me.New() runs InicializarControles while _esNuevo is still True, so edit mode also queries a
    ''' new code, which CargarProveedor then overwrites with the stored one. If the row is missing,
    ''' the form closes itself during construction.
    ''' </summary>
    Public Sub New(idProveedor As Integer)
        Me.New()
        _esNuevo = False
        CargarProveedor(idProveedor)
    End Sub

    ''' <summary>
    ''' Sets the defaults: type LOCAL, country Perú and active checked. In edit mode the loaded data
    ''' later replaces all of them.
    ''' </summary>
    Private Sub InicializarControles()
        ' Inicializar combobox de tipo proveedor
        cboTipoProveedor.Items.Clear()
        cboTipoProveedor.Items.AddRange(New String() {"LOCAL", "INTERNACIONAL"})
        cboTipoProveedor.SelectedItem = "LOCAL"
        txtPais.Text = "Perú"
        chkActivo.Checked = True
        
        ' Generar siguiente código para nuevos proveedores
        If _esNuevo Then
            GenerarCodigoProveedor()
        End If
    End Sub

    Private Sub GenerarCodigoProveedor()
        Try
            ' SUBSTRING from position 6 skips the five-character PROV- prefix, the rest is cast to
            ' a number, and the highest value plus one is left-padded to four digits. Example: a
            ' highest code of PROV-0042 gives 42 + 1 = 43, returned as PROV-0043. An empty table
            ' gives MAX NULL, COALESCE turns it into 0, and the result is PROV-0001.
            Dim query As String = "SELECT CONCAT('PROV-', LPAD(COALESCE(MAX(CAST(SUBSTRING(codigo_proveedor, 6) AS UNSIGNED)), 0) + 1, 4, '0')) FROM tbl_oc_proveedores"
            Dim result = DatabaseHelper.ExecuteScalar(query, New MySql.Data.MySqlClient.MySqlParameter() {})
            ' A Nothing result and any exception both fall back to PROV-0001, which
            ' ValidarCodigoDuplicado rejects on save if that code already exists.
            txtCodigo.Text = If(result IsNot Nothing, result.ToString(), "PROV-0001")
        Catch ex As Exception
            EventLogHelper.LogError("Error al generar código de proveedor", ex, Nothing)
            txtCodigo.Text = "PROV-0001"
        End Try
    End Sub

    ''' <summary>
    ''' Reads one row by id into a new Proveedores and then into the controls. Nullable columns
    ''' become "" or 0, while codigo_proveedor, nombre, tipo_proveedor and activo are read without a
    ''' null check. A missing row or any failure shows an error and closes the form.
    ''' </summary>
    Private Sub CargarProveedor(idProveedor As Integer)
        Try
            Dim query As String = "SELECT * FROM tbl_oc_proveedores WHERE id_proveedor = @id_proveedor"
            Dim parameters As MySql.Data.MySqlClient.MySqlParameter() = {
                MySqlParameterHelper.CreateIntParameter("@id_proveedor", idProveedor)
            }

            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(query, parameters)

            If dt.Rows.Count > 0 Then
                Dim row As DataRow = dt.Rows(0)
                _proveedor = New Proveedores() With {
                    .IdProveedor = Convert.ToInt32(row("id_proveedor")),
                    .CodigoProveedor = row("codigo_proveedor").ToString(),
                    .Nombre = row("nombre").ToString(),
                    .RFC = If(row.IsNull("rfc"), "", row("rfc").ToString()),
                    .Direccion = If(row.IsNull("direccion"), "", row("direccion").ToString()),
                    .Telefono = If(row.IsNull("telefono"), "", row("telefono").ToString()),
                    .Email = If(row.IsNull("email"), "", row("email").ToString()),
                    .ContactoPrincipal = If(row.IsNull("contacto_principal"), "", row("contacto_principal").ToString()),
                    .TipoProveedor = row("tipo_proveedor").ToString(),
                    .Pais = If(row.IsNull("pais"), "", row("pais").ToString()),
                    .DiasCredito = If(row.IsNull("dias_credito"), 0, Convert.ToInt32(row("dias_credito"))),
                    .LimiteCredito = If(row.IsNull("limite_credito"), 0D, Convert.ToDecimal(row("limite_credito"))),
                    .CuentaBancaria = If(row.IsNull("cuenta_bancaria"), "", row("cuenta_bancaria").ToString()),
                    .Activo = Convert.ToBoolean(row("activo"))
                }

                MostrarDatosProveedor()
            Else
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se encontró el proveedor especificado.", MessageBoxEffects.MessageType.ErrorType)
                Me.Close()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar proveedor", ex, $"id_proveedor={idProveedor}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar proveedor: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Needs _proveedor to be set; CargarProveedor calls this right after building it.
    ''' </summary>
    Private Sub MostrarDatosProveedor()
        txtIdProveedor.Text = _proveedor.IdProveedor.ToString()
        txtCodigo.Text = _proveedor.CodigoProveedor
        txtNombre.Text = _proveedor.Nombre
        txtRFC.Text = _proveedor.RFC
        txtDireccion.Text = _proveedor.Direccion
        txtTelefono.Text = _proveedor.Telefono
        txtEmail.Text = _proveedor.Email
        txtContacto.Text = _proveedor.ContactoPrincipal
        ' The stored type is matched against the two combo items, LOCAL and INTERNACIONAL.
        cboTipoProveedor.SelectedItem = _proveedor.TipoProveedor
        txtPais.Text = _proveedor.Pais
        txtDiasCredito.Text = _proveedor.DiasCredito.ToString()
        ' N2 adds group separators, so 15000 becomes 15,000.00 under a culture using those marks.
        ' Decimal.TryParse's default number style accepts group separators, so the text still
        ' validates on save.
        txtLimiteCredito.Text = If(_proveedor.LimiteCredito.HasValue, _proveedor.LimiteCredito.Value.ToString("N2"), "0.00")
        txtCuentaBancaria.Text = _proveedor.CuentaBancaria
        chkActivo.Checked = _proveedor.Activo
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If ValidarDatos() Then
            GuardarProveedor()
        End If
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, focusing the offending control:
    ''' code, name, duplicate code (a database query), days, then limit. Optional fields such as
    ''' email are not checked here.
    ''' </summary>
    Private Function ValidarDatos() As Boolean
        ' Validar campos requeridos
        If String.IsNullOrWhiteSpace(txtCodigo.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El código del proveedor es requerido.", MessageBoxEffects.MessageType.Warning)
            txtCodigo.Focus()
            Return False
        End If

        If String.IsNullOrWhiteSpace(txtNombre.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El nombre del proveedor es requerido.", MessageBoxEffects.MessageType.Warning)
            txtNombre.Focus()
            Return False
        End If

        ' Validar que el código no se repita
        If ValidarCodigoDuplicado() Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El código del proveedor ya existe. Por favor use otro código.", MessageBoxEffects.MessageType.Warning)
            txtCodigo.Focus()
            Return False
        End If

        ' Validar días de crédito
        Dim diasCredito As Integer
        If Not Integer.TryParse(txtDiasCredito.Text, diasCredito) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Los días de crédito deben ser un número válido.", MessageBoxEffects.MessageType.Warning)
            txtDiasCredito.Focus()
            Return False
        End If

        ' Validar límite de crédito
        Dim limiteCredito As Decimal
        If Not Decimal.TryParse(txtLimiteCredito.Text, limiteCredito) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El límite de crédito debe ser un valor numérico válido.", MessageBoxEffects.MessageType.Warning)
            txtLimiteCredito.Focus()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Counts rows with the trimmed code. In edit mode the current id is excluded, so keeping an
    ''' unchanged code does not count as a duplicate. Any failure is logged and reported as no
    ''' duplicate, which lets validation continue.
    ''' </summary>
    Private Function ValidarCodigoDuplicado() As Boolean
        Try
            Dim query As String = "SELECT COUNT(*) FROM tbl_oc_proveedores WHERE codigo_proveedor = @codigo"
            If Not _esNuevo Then
                query &= " AND id_proveedor <> @id_proveedor"
            End If

            Dim parameters As New List(Of MySql.Data.MySqlClient.MySqlParameter)
            parameters.Add(MySqlParameterHelper.CreateStringParameter("@codigo", txtCodigo.Text.Trim()))
            If Not _esNuevo Then
                parameters.Add(MySqlParameterHelper.CreateIntParameter("@id_proveedor", _proveedor.IdProveedor))
            End If

            ' Any positive count means another row already uses the code.
            Dim result As Integer = Convert.ToInt32(DatabaseHelper.ExecuteScalar(query, parameters.ToArray()))
            Return result > 0
        Catch ex As Exception
            EventLogHelper.LogError("Error al validar código duplicado de proveedor", ex, txtCodigo.Text)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For a new supplier the insert must run before ObtenerIdProveedorInsertado looks the row up
    ''' by code. scope.Complete is called before the message and Close, and the transaction ends
    ''' when the Using block disposes the scope. An exception skips Complete, shows the error and
    ''' leaves the form open for another attempt.
    ''' </summary>
    Private Sub GuardarProveedor()
        Try
            Using scope As New System.Transactions.TransactionScope()
                If _esNuevo Then
                    InsertarProveedor()
                    ' Obtener el ID del proveedor recién insertado
                    ObtenerIdProveedorInsertado()
                Else
                    ActualizarProveedor()
                End If

                scope.Complete()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Proveedor guardado correctamente.", MessageBoxEffects.MessageType.Hability)
                ' DialogResult OK tells a ShowDialog caller to read ProveedorGuardado and the
                ' related properties.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error al guardar proveedor", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al guardar proveedor: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the newest id carrying the just-saved code, then reuses CargarProveedor so that
    ''' _proveedor and the controls show the stored values, including any database defaults.
    ''' CargarProveedor handles its own errors, so this Catch only sees failures of the lookup and
    ''' conversion made here.
    ''' </summary>
    Private Sub ObtenerIdProveedorInsertado()
        Try
            ' Buscar el proveedor recién insertado por código para obtener su ID
            Dim query As String = "SELECT id_proveedor FROM tbl_oc_proveedores WHERE codigo_proveedor = @codigo ORDER BY id_proveedor DESC LIMIT 1"
            Dim parameters As MySql.Data.MySqlClient.MySqlParameter() = {
                MySqlParameterHelper.CreateStringParameter("@codigo", txtCodigo.Text.Trim())
            }

            Dim result As Integer = Convert.ToInt32(DatabaseHelper.ExecuteScalar(query, parameters))

            ' Cargar el proveedor completo para tener acceso a todos sus datos
            CargarProveedor(result)

        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener id de proveedor insertado", ex, txtCodigo.Text)
            ' Si falla, al menos crear el objeto básico con el código ingresado
            _proveedor = New Proveedores() With {
                .CodigoProveedor = txtCodigo.Text.Trim(),
                .Nombre = txtNombre.Text.Trim(),
                .RFC = txtRFC.Text.Trim(),
                .Direccion = txtDireccion.Text.Trim(),
                .Telefono = txtTelefono.Text.Trim(),
                .Email = txtEmail.Text.Trim(),
                .ContactoPrincipal = txtContacto.Text.Trim(),
                .TipoProveedor = cboTipoProveedor.SelectedItem.ToString(),
                .Pais = txtPais.Text.Trim(),
                .DiasCredito = Integer.Parse(txtDiasCredito.Text),
                .LimiteCredito = Decimal.Parse(txtLimiteCredito.Text),
                .CuentaBancaria = txtCuentaBancaria.Text.Trim(),
                .Activo = chkActivo.Checked
            }
        End Try
    End Sub

    Private Sub InsertarProveedor()
        Dim query As String = "INSERT INTO tbl_oc_proveedores (codigo_proveedor, nombre, rfc, direccion, telefono, email, contacto_principal, tipo_proveedor, pais, dias_credito, limite_credito, cuenta_bancaria, activo, usuario_creacion) " &
                             "VALUES (@codigo, @nombre, @rfc, @direccion, @telefono, @email, @contacto, @tipo, @pais, @dias_credito, @limite_credito, @cuenta_bancaria, @activo, @usuario)"

        Dim parameters As MySql.Data.MySqlClient.MySqlParameter() = ObtenerParametrosProveedor()

        DatabaseHelper.ExecuteNonQuery(query, parameters)
    End Sub

    Private Sub ActualizarProveedor()
        Dim query As String = "UPDATE tbl_oc_proveedores SET codigo_proveedor = @codigo, nombre = @nombre, rfc = @rfc, direccion = @direccion, telefono = @telefono, email = @email, " &
                             "contacto_principal = @contacto, tipo_proveedor = @tipo, pais = @pais, dias_credito = @dias_credito, limite_credito = @limite_credito, " &
                             "cuenta_bancaria = @cuenta_bancaria, activo = @activo, usuario_modificacion = @usuario WHERE id_proveedor = @id_proveedor"

        ' The shared parameter set is extended with @id_proveedor for the WHERE clause; here
        ' @usuario fills usuario_modificacion.
        Dim parameters() As MySql.Data.MySqlClient.MySqlParameter = ObtenerParametrosProveedor()
        parameters = parameters.Concat({
            MySqlParameterHelper.CreateIntParameter("@id_proveedor", _proveedor.IdProveedor)
        }).ToArray()

        DatabaseHelper.ExecuteNonQuery(query, parameters)
    End Sub

    ''' <summary>
    ''' Builds the parameters shared by insert and update. Blank optional text fields are sent as
    ''' DBNull rather than empty strings, and the RUC is trimmed and uppercased. Unparsable numbers
    ''' become 0, though ValidarDatos normally rejects them first.
    ''' </summary>
    Private Function ObtenerParametrosProveedor() As MySql.Data.MySqlClient.MySqlParameter()
        Dim diasCredito As Integer = 0
        Integer.TryParse(txtDiasCredito.Text, diasCredito)
        Dim limiteCredito As Decimal = 0
        Decimal.TryParse(txtLimiteCredito.Text, limiteCredito)
        
        Return {
            MySqlParameterHelper.CreateStringParameter("@codigo", txtCodigo.Text.Trim()),
            MySqlParameterHelper.CreateStringParameter("@nombre", txtNombre.Text.Trim()),
            MySqlParameterHelper.CreateStringParameter("@rfc", If(String.IsNullOrWhiteSpace(txtRFC.Text), DBNull.Value, txtRFC.Text.Trim().ToUpper())),
            MySqlParameterHelper.CreateStringParameter("@direccion", If(String.IsNullOrWhiteSpace(txtDireccion.Text), DBNull.Value, txtDireccion.Text.Trim())),
            MySqlParameterHelper.CreateStringParameter("@telefono", If(String.IsNullOrWhiteSpace(txtTelefono.Text), DBNull.Value, txtTelefono.Text.Trim())),
            MySqlParameterHelper.CreateStringParameter("@email", If(String.IsNullOrWhiteSpace(txtEmail.Text), DBNull.Value, txtEmail.Text.Trim())),
            MySqlParameterHelper.CreateStringParameter("@contacto", If(String.IsNullOrWhiteSpace(txtContacto.Text), DBNull.Value, txtContacto.Text.Trim())),
            MySqlParameterHelper.CreateStringParameter("@tipo", cboTipoProveedor.SelectedItem.ToString()),
            MySqlParameterHelper.CreateStringParameter("@pais", If(String.IsNullOrWhiteSpace(txtPais.Text), DBNull.Value, txtPais.Text.Trim())),
            MySqlParameterHelper.CreateIntParameter("@dias_credito", diasCredito),
            MySqlParameterHelper.CreateDecimalParameter("@limite_credito", limiteCredito),
            MySqlParameterHelper.CreateStringParameter("@cuenta_bancaria", If(String.IsNullOrWhiteSpace(txtCuentaBancaria.Text), DBNull.Value, txtCuentaBancaria.Text.Trim())),
            MySqlParameterHelper.CreateBoolParameter("@activo", chkActivo.Checked),
            MySqlParameterHelper.CreateStringParameter("@usuario", BDTools._usuarioLogueado)
        }
    End Function

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnGenerarCodigo_Click(sender As Object, e As EventArgs) Handles btnGenerarCodigo.Click
        GenerarCodigoProveedor()
    End Sub

    ''' <summary>
    ''' Only digits and backspace pass, so a minus sign or a decimal point cannot be typed.
    ''' </summary>
    Private Sub txtDiasCredito_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDiasCredito.KeyPress
        ' Permitir solo números enteros
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> ControlChars.Back Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Digits, one dot and backspace pass. The second check looks at the whole current text, so a
    ''' dot is refused whenever one already exists: typing . into 12.5 does nothing.
    ''' </summary>
    Private Sub txtLimiteCredito_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLimiteCredito.KeyPress
        ' Permitir números, punto decimal y backspace
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "." AndAlso e.KeyChar <> ControlChars.Back Then
            e.Handled = True
        End If

        ' Solo permitir un punto decimal
        If e.KeyChar = "." AndAlso DirectCast(sender, TextBox).Text.IndexOf(".") > -1 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Clearing the box resets it to 0 at once, so ValidarDatos never sees an empty days value from
    ''' this control.
    ''' </summary>
    Private Sub txtDiasCredito_TextChanged(sender As Object, e As EventArgs) Handles txtDiasCredito.TextChanged
        ' Evitar que el campo quede vacío
        If String.IsNullOrWhiteSpace(txtDiasCredito.Text) Then
            txtDiasCredito.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' Same rule for the limit, which resets to 0.00 and so always parses.
    ''' </summary>
    Private Sub txtLimiteCredito_TextChanged(sender As Object, e As EventArgs) Handles txtLimiteCredito.TextChanged
        ' Validar que el campo no quede vacío
        If String.IsNullOrWhiteSpace(txtLimiteCredito.Text) Then
            txtLimiteCredito.Text = "0.00"
        End If
    End Sub

    ''' <summary>
    ''' Letters, digits, hyphens and backspace are the only keys accepted.
    ''' </summary>
    Private Sub txtRFC_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRFC.KeyPress
        ' Permitir solo letras, números y guiones para RUC
        If Not Char.IsLetterOrDigit(e.KeyChar) AndAlso e.KeyChar <> "-" AndAlso e.KeyChar <> ControlChars.Back Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Warns and refocuses, but leaves e.Cancel unset.
    ''' </summary>
    Private Sub txtEmail_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtEmail.Validating
        If Not String.IsNullOrWhiteSpace(txtEmail.Text) AndAlso Not IsValidEmail(txtEmail.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El formato del email no es válido.", MessageBoxEffects.MessageType.Warning)
            txtEmail.Focus()
        End If
    End Sub

    Private Function IsValidEmail(email As String) As Boolean
        Try
            Dim addr = New System.Net.Mail.MailAddress(email)
            Return addr.Address = email
        Catch
            Return False
        End Try
    End Function

    Private Sub frmEditarProveedor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' The button needs at least 11 characters, while F5 in the RUC box needs exactly 11. A
    ''' 12-character entry is therefore sent by the button but ignored by F5.
    ''' </summary>
    Private Async Sub btnConsultarRuc_Click(sender As Object, e As EventArgs) Handles btnConsultarRuc.Click
        Dim ruc As String = txtRFC.Text.Trim()
        If String.IsNullOrEmpty(ruc) OrElse ruc.Length < 11 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingrese un RUC de 11 dígitos antes de consultar.", MessageBoxEffects.MessageType.Hability)
            txtRFC.Focus()
            Exit Sub
        End If
        Await ConsultarRucSunatAsync(ruc)
    End Sub

    Private Async Sub txtRFC_KeyDown(sender As Object, e As KeyEventArgs) Handles txtRFC.KeyDown
        If e.KeyCode = Keys.F5 Then
            Dim ruc As String = txtRFC.Text.Trim()
            If ruc.Length = 11 Then
                Await ConsultarRucSunatAsync(ruc)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disables the button while the request is pending so it cannot be triggered twice. The
    ''' Finally block restores it even after the early Exit Function or an exception. On success the
    ''' name is always replaced, the address only when the service returns one, and the country only
    ''' when blank.
    ''' </summary>
    Private Async Function ConsultarRucSunatAsync(ruc As String) As Task
        Try
            btnConsultarRuc.Enabled = False
            btnConsultarRuc.Text = "⏳ Consultando..."

            Dim resultado As RucApiClient.RucInfo = Await RucApiClient.ConsultarAsync(ruc)

            If resultado Is Nothing OrElse Not resultado.Exitoso Then
                ' The null-conditional leaves the message ending empty when no result object came
                ' back.
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo consultar el RUC:{Environment.NewLine}{resultado?.MensajeError}", MessageBoxEffects.MessageType.Warning)
                Exit Function
            End If

            txtNombre.Text = resultado.RazonSocial

            If Not String.IsNullOrEmpty(resultado.DireccionCompleta) Then
                txtDireccion.Text = resultado.DireccionCompleta
            End If

            If txtPais.Text.Trim() = "" Then txtPais.Text = "Perú"

            Dim estadoSunat As String = resultado.Estado
            Dim condicionSunat As String = resultado.Condicion
            ' EsActivo chooses both the leading mark and the dialog icon.
            Dim iconoActivo As String = If(resultado.EsActivo, "✅", "⚠️")

            MessageBox.Show(
                $"{iconoActivo} RUC: {ruc}{Environment.NewLine}" &
                $"Razón Social: {resultado.RazonSocial}{Environment.NewLine}" &
                $"Estado: {estadoSunat}{Environment.NewLine}" &
                $"Condición: {condicionSunat}{Environment.NewLine}" &
                $"Dirección: {resultado.DireccionFiscal}{Environment.NewLine}" &
                $"Ubigeo: {resultado.Distrito}, {resultado.Provincia}, {resultado.Departamento}",
                "Datos SUNAT",
                MessageBoxButtons.OK,
                If(resultado.EsActivo, MessageBoxIcon.Information, MessageBoxIcon.Warning))

        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al consultar SUNAT: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        Finally
            btnConsultarRuc.Enabled = True
            btnConsultarRuc.Text = "🔍 Consultar &RUC"
        End Try
    End Function

End Class
