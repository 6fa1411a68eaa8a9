' Dialog form that creates or edits one row of tbl_oc_config_aprobaciones. Each row holds a
' purchase type, an approval level, an amount range, an approver role, an optional approver user
' and an active flag. The constructor fills the combo lists first, then either reads the existing
' row by id or puts default values into the controls. On save the form validates the inputs, then
' runs an INSERT or an UPDATE chosen by whether an id was given. Both statements take their shared
' values from AgregarParametros, so they stay aligned. Outcomes are reported on the main window's
' status label, and the form closes only after a save that raised no exception.
Imports MySql.Data.MySqlClient

Public Class frmEditarConfiguracion

    ''' <summary>
    ''' Fixes the mode for the whole life of the form: Nothing means a new row, and a value is the
    ''' id of the row to read and later update.
    ''' </summary>
    Private idConfig As Integer?
    ''' <summary>
    ''' Becomes True only in BtnGuardar_Click after the insert or update completes, so it stays
    ''' False on cancel or when the save throws.
    ''' </summary>
    Public Guardado As Boolean = False

    ''' <summary>
    ''' Constructor para nueva o editar configuración
    ''' </summary>
    Public Sub New(configId As Integer?)
        InitializeComponent()
        idConfig = configId
        ' The lists must exist before the mode branch, because CargarConfiguracion sets
        ' cmbUsuario.SelectedValue, which can only match a user once the user list is loaded.
        CargarCombobox()

        If idConfig.HasValue Then
            ' Modo Editar
            Me.Text = "Editar Configuración"
            CargarConfiguracion()
        Else
            ' Modo Nuevo
            Me.Text = "Nueva Configuración"
            ' The range 0.00 to 999999999.99 makes a new rule cover any amount until the user
            ' narrows it; the level starts at 1 and the rule starts active.
            cmbTipoCompra.Text = "TODOS"
            cmbRolAprobador.Text = "APROBADOR_OC"
            txtMontoMin.Text = "0.00"
            txtMontoMax.Text = "999999999.99"
            nudNivel.Value = 1
            chkActivo.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Carga los ComboBoxes con los valores disponibles
    ''' </summary>
    Private Sub CargarCombobox()
        AprobacionHelper.CargarComboUsuarios(cmbUsuario, True)

        ' Tipos de compra predefinidos
        cmbTipoCompra.Items.Clear()
        ' Clearing first keeps the fixed lists from growing if this routine runs more than once.
        cmbTipoCompra.Items.AddRange(New Object() {"TODOS", "LOCAL", "IMPORTADA", "MIXTA"})

        ' Roles aprobadores predefinidos
        cmbRolAprobador.Items.Clear()
        cmbRolAprobador.Items.AddRange(New Object() {
            "APROBADOR_OC",
            "GERENCIA",
            "COMPRAS",
            "FINANZAS",
            "ADMINISTRADOR"
        })
    End Sub


    ''' <summary>
    ''' Carga los datos de la configuración desde BD
    ''' </summary>
    Private Sub CargarConfiguracion()
        ' Does nothing in new mode, since there is no id to look up.
        If Not idConfig.HasValue Then Return

        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()

                Dim sql As String = "
                    SELECT 
                        tipo_compra,
                        nivel_aprobacion,
                        monto_minimo,
                        monto_maximo,
                        rol_aprobador,
                        usuario_aprobador,
                        activo
                    FROM tbl_oc_config_aprobaciones 
                    WHERE id_configuracion = @id_configuracion"

                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@id_configuracion", idConfig.Value)

                    Using dr As MySqlDataReader = cmd.ExecuteReader()
                        ' If no row matches the id, the controls keep their designer values and no
                        ' message is shown.
                        If dr.Read() Then
                            cmbTipoCompra.Text = dr("tipo_compra").ToString()
                            ' Assigning a value outside the control's Minimum and Maximum throws,
                            ' and the Catch below handles it.
                            nudNivel.Value = Convert.ToDecimal(dr("nivel_aprobacion"))
                            ' Uses the same "0.00" format as FormatearMonto; for example, a stored
                            ' 1500 shows as "1500.00".
                            txtMontoMin.Text = Convert.ToDecimal(dr("monto_minimo")).ToString("0.00")
                            txtMontoMax.Text = Convert.ToDecimal(dr("monto_maximo")).ToString("0.00")
                            Dim rolAprobador As String = dr("rol_aprobador").ToString()
                            ' A stored role outside the five predefined ones is added to the list,
                            ' so it still displays and is saved back unchanged; an empty role is
                            ' not added.
                            If rolAprobador.Length > 0 AndAlso Not cmbRolAprobador.Items.Contains(rolAprobador) Then
                                cmbRolAprobador.Items.Add(rolAprobador)
                            End If
                            cmbRolAprobador.Text = rolAprobador

                            Dim usuarioAprobador As String = dr("usuario_aprobador").ToString()
                            ' A NULL column gives an empty string through ToString, which leaves
                            ' the user combo with no selection.
                            If Not String.IsNullOrEmpty(usuarioAprobador) Then
                                cmbUsuario.SelectedValue = usuarioAprobador
                            Else
                                cmbUsuario.SelectedIndex = -1  ' sin selección
                            End If

                            ' Convert.ToBoolean accepts either a boolean or a numeric column
                            ' value, with nonzero meaning True.
                            chkActivo.Checked = Convert.ToBoolean(dr("activo"))

                            If txtObservaciones IsNot Nothing Then
                                ' The observations box is only cleared; neither SQL statement in
                                ' this form reads or writes it.
                                txtObservaciones.Text = String.Empty
                            End If

                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' Any failure, including a connection or conversion error, is logged with the id, and
            ' the form stays open showing whatever was loaded before the error.
            EventLogHelper.LogError("Error al cargar configuración", ex,
                $"id_configuracion={idConfig}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"Error al cargar configuración: {ex.Message}",
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub


    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Validaciones
        If Not ValidarFormulario() Then Return

        Try
            Dim resultado As Boolean = False

            ' The same nullable id that chose the mode in the constructor chooses between UPDATE
            ' and INSERT here.
            If idConfig.HasValue Then
                resultado = ActualizarConfiguracion()
            Else
                resultado = CrearConfiguracion()
            End If

            ' Both save functions either return True or throw, so this branch runs only when no
            ' exception occurred.
            If resultado Then
                Guardado = True
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al guardar configuración", ex,
                $"id_configuracion={idConfig}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"Error al guardar configuración: {ex.Message}",
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Closes without touching the database, and Guardado stays False.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Valida el formulario antes de guardar
    ''' </summary>
    Private Function ValidarFormulario() As Boolean
        ' Tipo de compra
        If String.IsNullOrEmpty(cmbTipoCompra.Text) Then
            ' Checks run in order and stop at the first failure, putting focus on the offending
            ' control so the user can correct one thing at a time.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Debe seleccionar un tipo de compra", MessageBoxEffects.MessageType.Warning)
            cmbTipoCompra.Focus()
            Return False
        End If

        ' Monto mínimo
        Dim montoMin As Decimal
        ' TryParse uses the current culture, the same rule that FormatearMonto and
        ' AgregarParametros apply to these texts.
        If Not Decimal.TryParse(txtMontoMin.Text, montoMin) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Monto mínimo inválido", MessageBoxEffects.MessageType.Warning)
            txtMontoMin.Focus()
            Return False
        End If

        ' Monto máximo
        Dim montoMax As Decimal
        If Not Decimal.TryParse(txtMontoMax.Text, montoMax) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Monto máximo inválido", MessageBoxEffects.MessageType.Warning)
            txtMontoMax.Focus()
            Return False
        End If

        ' Validar que monto mínimo < monto máximo
        If montoMin >= montoMax Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "El monto mínimo debe ser menor al máximo", MessageBoxEffects.MessageType.Warning)
            txtMontoMin.Focus()
            Return False
        End If

        ' Rol aprobador
        If String.IsNullOrEmpty(cmbRolAprobador.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Debe seleccionar un rol aprobador", MessageBoxEffects.MessageType.Warning)
            cmbRolAprobador.Focus()
            Return False
        End If

        ' The level needs no check here, because the NumericUpDown already keeps it within its own
        ' bounds.
        Return True
    End Function

    ''' <summary>
    ''' Crea una nueva configuración
    ''' </summary>
    Private Function CrearConfiguracion() As Boolean
        ' Opens its own connection; any exception propagates to BtnGuardar_Click, which logs it
        ' and keeps the form open.
        Using cn As New MySqlConnection(BDTools.cnString)
            cn.Open()

            Dim sql As String = "
                INSERT INTO tbl_oc_config_aprobaciones (
                    tipo_compra, nivel_aprobacion, monto_minimo, monto_maximo,
                    rol_aprobador, usuario_aprobador, activo,
                    usuario_creacion, fecha_creacion
                ) VALUES (
                    @tipo_compra, @nivel_aprobacion, @monto_minimo, @monto_maximo,
                    @rol_aprobador, @usuario_aprobador, @activo,
                    @usuario_creacion, NOW()
                )"

            Using cmd As New MySqlCommand(sql, cn)
                AgregarParametros(cmd)
                ' The creating user is recorded alongside fecha_creacion, which the server sets
                ' with NOW().
                cmd.Parameters.AddWithValue("@usuario_creacion", BDTools._usuarioLogueado)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
            "Configuración creada correctamente",
            MessageBoxEffects.MessageType.Hability)
        ' Reached only when ExecuteNonQuery did not throw; the affected row count is not checked.
        Return True
    End Function

    ''' <summary>
    ''' Actualiza una configuración existente
    ''' </summary>
    Private Function ActualizarConfiguracion() As Boolean
        Using cn As New MySqlConnection(BDTools.cnString)
            cn.Open()

            Dim sql As String = "
                UPDATE tbl_oc_config_aprobaciones 
                SET tipo_compra = @tipo_compra,
                    nivel_aprobacion = @nivel_aprobacion,
                    monto_minimo = @monto_minimo,
                    monto_maximo = @monto_maximo,
                    rol_aprobador = @rol_aprobador,
                    usuario_aprobador = @usuario_aprobador,
                    activo = @activo,
                    usuario_modificacion = @usuario_modificacion,
                    fecha_modificacion = NOW()
                WHERE id_configuracion = @id_configuracion"

            Using cmd As New MySqlCommand(sql, cn)
                AgregarParametros(cmd)
                ' The WHERE clause uses the id from the constructor, so the update touches only
                ' the row that was loaded.
                cmd.Parameters.AddWithValue("@id_configuracion", idConfig.Value)
                cmd.Parameters.AddWithValue("@usuario_modificacion", BDTools._usuarioLogueado)
                ' If the row was removed after loading, nothing is updated and no error is raised,
                ' so the form still reports success.
                cmd.ExecuteNonQuery()
            End Using
        End Using

        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
            "Configuración actualizada correctamente",
            MessageBoxEffects.MessageType.Hability)
        Return True
    End Function

    ''' <summary>
    ''' Agrega los parámetros comunes al comando SQL
    ''' </summary>
    Private Sub AgregarParametros(cmd As MySqlCommand)
        cmd.Parameters.AddWithValue("@tipo_compra", cmbTipoCompra.Text)
        cmd.Parameters.AddWithValue("@nivel_aprobacion", nudNivel.Value)
        ' Decimal.Parse here depends on ValidarFormulario having already confirmed that both texts
        ' parse.
        cmd.Parameters.AddWithValue("@monto_minimo", Decimal.Parse(txtMontoMin.Text))
        cmd.Parameters.AddWithValue("@monto_maximo", Decimal.Parse(txtMontoMax.Text))
        cmd.Parameters.AddWithValue("@rol_aprobador", cmbRolAprobador.Text)
        ' Convert.ToString turns a missing selection (Nothing) into an empty string, which the
        ' next lines store as SQL NULL.
        Dim usuarioAprobador As String = Convert.ToString(cmbUsuario.SelectedValue)
        If String.IsNullOrEmpty(usuarioAprobador) Then
            cmd.Parameters.AddWithValue("@usuario_aprobador", DBNull.Value)
        Else
            cmd.Parameters.AddWithValue("@usuario_aprobador", usuarioAprobador)
        End If
        ' Sent as a boolean; CargarConfiguracion converts it back with Convert.ToBoolean.
        cmd.Parameters.AddWithValue("@activo", chkActivo.Checked)
    End Sub

    ' Formatear montos al salir del campo
    Private Sub TxtMontoMin_Leave(sender As Object, e As EventArgs) Handles txtMontoMin.Leave
        ' Runs when focus leaves the box, so the text is normalized before validation reads it on
        ' save.
        FormatearMonto(txtMontoMin)
    End Sub

    Private Sub TxtMontoMax_Leave(sender As Object, e As EventArgs) Handles txtMontoMax.Leave
        FormatearMonto(txtMontoMax)
    End Sub

    Private Sub FormatearMonto(textBox As TextBox)
        Dim valor As String = textBox.Text
        Dim monto As Decimal = 0

        ' Only parseable text is reformatted, for example "12.3" becomes "12.30"; invalid text is
        ' left as typed so ValidarFormulario can flag it.
        If Decimal.TryParse(valor, monto) Then
            textBox.Text = Decimal.Parse(textBox.Text).ToString("0.00")
        End If
    End Sub
End Class
