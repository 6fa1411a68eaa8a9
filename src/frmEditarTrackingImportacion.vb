' A dialog that creates or edits one import-tracking row linked to an imported purchase order. The
' id given to the constructor decides the mode: zero means insert, and any other value loads that
' row on Load and later updates it. Load sets default dates and audit fields first, then fills the
' order and status lists, and only then copies the stored row into the controls, so the order
' combo is already bound when its selected value is set. Saving validates the required fields and
' runs the INSERT or UPDATE through DatabaseHelper. It closes with DialogResult OK on success; on
' failure it keeps the dialog open and shows the error in the main window's status label.
Imports MySql.Data.MySqlClient

Public Class frmEditarTrackingImportacion

    Private helper As New DatabaseHelper
    Private idTracking As Integer = 0
    ''' <summary>
    ''' Set once in the constructor; it chooses between loading and defaults on Load, and between
    ''' insert and update on save.
    ''' </summary>
    Private esNuevo As Boolean = True

    ' ============================================================================
    ' CONSTRUCTOR
    ' ============================================================================
    Public Sub New(Optional trackingId As Integer = 0)
        InitializeComponent()
        Me.idTracking = trackingId
        ' For example, New() leaves the id at 0, so esNuevo is True; New(15) gives False, and Load
        ' reads row 15.
        Me.esNuevo = (trackingId = 0)
    End Sub

    ' ============================================================================
    ' EVENTOS DEL FORMULARIO
    ' ============================================================================

    Private Sub frmEditarTrackingImportacion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ConfigurarControles()
            CargarDatosIniciales()

            ' If CargarDatosExistente rethrows, the catch below logs it and shows it, and the form
            ' stays open with the defaults already set.
            If Not esNuevo Then
                CargarDatosExistente()
            Else
                ' Valores por defecto para nuevo registro
                txtUsuario.Text = BDTools._usuarioLogueado
                dtpFechaRegistro.Value = DateTime.Now
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar formulario de tracking", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al cargar formulario: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub ConfigurarControles()
        ' Configurar fechas por defecto
        dtpFechaEvento.Value = DateTime.Now
        ' The estimated date defaults to seven days after the moment the form opens.
        dtpFechaEstimada.Value = DateTime.Now.AddDays(7)
        dtpFechaRegistro.Value = DateTime.Now

        ' Configurar campos de auditoría
        txtUsuario.Text = BDTools._usuarioLogueado
        ' The audit fields are display only: a new row saves the logged-in user and the time the
        ' form opened, and an edited row writes back the stored values loaded into them.
        txtUsuario.ReadOnly = True
        dtpFechaRegistro.Enabled = False

    End Sub

    Private Sub CargarDatosIniciales()
        Try
            ' Cargar órdenes de compra importadas
            Dim queryOC As String = "SELECT id_oc, numero_oc FROM tbl_oc_ordenes_compra WHERE tipo_compra = 'IMPORTADA' ORDER BY numero_oc"
            ' Only orders whose tipo_compra is IMPORTADA are listed, sorted by number. The combo
            ' shows numero_oc, and SelectedValue yields id_oc, which the save methods convert to
            ' Int32.
            Dim dtOC As DataTable = DatabaseHelper.ExecuteQuery(queryOC)
            cboNumeroOC.DataSource = dtOC
            cboNumeroOC.DisplayMember = "numero_oc"
            cboNumeroOC.ValueMember = "id_oc"

            ' Cargar estados de evento
            cboEstado.Items.Clear()
            ' These fixed strings are what gets stored in estado_evento. Index 0 makes PENDIENTE
            ' the default for new records.
            cboEstado.Items.AddRange({"PENDIENTE", "EN_PROCESO", "COMPLETADO", "CANCELADO"})
            cboEstado.SelectedIndex = 0

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar datos iniciales de tracking", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al cargar datos iniciales: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub CargarDatosExistente()
        Try
            Dim query As String = "SELECT 
                t.id_oc,
                oc.numero_oc,
                t.evento,
                t.fecha_evento,
                t.fecha_estimada,
                t.ubicacion,
                t.estado_evento,
                t.observaciones,
                t.usuario_registro,
                t.fecha_registro
            FROM tbl_oc_tracking_importacion t
            INNER JOIN tbl_oc_ordenes_compra oc ON t.id_oc = oc.id_oc
            WHERE t.id_tracking = @IdTracking"

            Dim parameters() As MySqlParameter = {
                New MySqlParameter("@IdTracking", idTracking)
            }

            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(query, parameters)

            ' If no row matches the id, nothing is reported and the controls keep their defaults.
            If dt.Rows.Count > 0 Then
                Dim row As DataRow = dt.Rows(0)

                ' Cargar datos básicos
                cboNumeroOC.SelectedValue = Convert.ToInt32(row("id_oc"))
                txtEvento.Text = row("evento").ToString()
                txtUbicacion.Text = row("ubicacion").ToString()
                ' A NULL observation shows as empty text. On save, blank text is sent back as
                ' NULL, so a NULL round-trips as NULL.
                txtObservaciones.Text = If(IsDBNull(row("observaciones")), "", row("observaciones").ToString())
                txtUsuario.Text = row("usuario_registro").ToString()

                ' Cargar fechas
                If Not IsDBNull(row("fecha_evento")) Then
                    dtpFechaEvento.Value = Convert.ToDateTime(row("fecha_evento"))
                End If

                If Not IsDBNull(row("fecha_estimada")) Then
                    dtpFechaEstimada.Value = Convert.ToDateTime(row("fecha_estimada"))
                Else
                    ' A stored NULL estimated date unchecks the picker; both save methods send
                    ' NULL whenever Checked is False.
                    dtpFechaEstimada.Checked = False
                End If

                If Not IsDBNull(row("fecha_registro")) Then
                    dtpFechaRegistro.Value = Convert.ToDateTime(row("fecha_registro"))
                End If

                ' Cargar estado del evento
                cboEstado.Text = row("estado_evento").ToString()

            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar datos existentes de tracking", ex, $"id_tracking={idTracking}")
            ' This is rethrown as a new exception carrying only the message text. Load's catch
            ' logs it again and shows it to the user.
            Throw New Exception("Error al cargar datos existentes: " & ex.Message)
        End Try
    End Sub

    ' ============================================================================
    ' EVENTOS DE BOTONES
    ' ============================================================================

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' A validation failure returns before any database work, so the dialog stays open with
        ' focus on the first missing field.
        If Not ValidarDatos() Then
            Return
        End If

        Try
            If esNuevo Then
                InsertarTracking()
            Else
                ActualizarTracking()
            End If

            ' OK is set only after the write succeeds, so a caller can tell a saved record from a
            ' cancel or an error.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            EventLogHelper.LogError("Error al guardar tracking", ex, $"id_tracking={idTracking}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al guardar: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in this order: order, event, location. The first failure shows a warning,
    ''' focuses its control and returns False. The order needs both text and a SelectedValue, so
    ''' typed text that matches no list item fails.
    ''' </summary>
    Private Function ValidarDatos() As Boolean
        ' Validar número de orden de compra
        If String.IsNullOrWhiteSpace(cboNumeroOC.Text) OrElse cboNumeroOC.SelectedValue Is Nothing Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El número de orden de compra es requerido", MessageBoxEffects.MessageType.Warning)
            cboNumeroOC.Focus()
            Return False
        End If

        ' Validar evento
        If String.IsNullOrWhiteSpace(txtEvento.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El evento es requerido", MessageBoxEffects.MessageType.Warning)
            txtEvento.Focus()
            Return False
        End If

        ' Validar ubicación
        If String.IsNullOrWhiteSpace(txtUbicacion.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La ubicación es requerida", MessageBoxEffects.MessageType.Warning)
            txtUbicacion.Focus()
            Return False
        End If

        Return True
    End Function

    Private Sub InsertarTracking()
        Dim query As String = "INSERT INTO tbl_oc_tracking_importacion (
            id_oc, evento, fecha_evento, fecha_estimada, 
            ubicacion, estado_evento, observaciones, usuario_registro, fecha_registro
        ) VALUES (
            @IdOC, @Evento, @FechaEvento, @FechaEstimada,
            @Ubicacion, @Estado, @Observaciones, @Usuario, @FechaRegistro
        )"

        Dim parameters() As MySqlParameter = {
            New MySqlParameter("@IdOC", Convert.ToInt32(cboNumeroOC.SelectedValue)),
            New MySqlParameter("@Evento", txtEvento.Text.Trim()),
            New MySqlParameter("@FechaEvento", dtpFechaEvento.Value),
            New MySqlParameter("@FechaEstimada", If(dtpFechaEstimada.Checked, CType(dtpFechaEstimada.Value, Object), DBNull.Value)),
            New MySqlParameter("@Ubicacion", txtUbicacion.Text.Trim()),
            New MySqlParameter("@Estado", cboEstado.Text),
            New MySqlParameter("@Observaciones", If(String.IsNullOrWhiteSpace(txtObservaciones.Text), DBNull.Value, CType(txtObservaciones.Text.Trim(), Object))),
            New MySqlParameter("@Usuario", txtUsuario.Text.Trim()),
            New MySqlParameter("@FechaRegistro", dtpFechaRegistro.Value)
        }

        DatabaseHelper.ExecuteNonQuery(query, parameters)
    End Sub

    ''' <summary>
    ''' Every column is rewritten from the controls, including the audit fields. Those fields hold
    ''' the loaded values and are read-only, so their stored values are kept.
    ''' </summary>
    Private Sub ActualizarTracking()
        Dim query As String = "UPDATE tbl_oc_tracking_importacion SET
            id_oc = @IdOC,
            evento = @Evento,
            fecha_evento = @FechaEvento,
            fecha_estimada = @FechaEstimada,
            ubicacion = @Ubicacion,
            estado_evento = @Estado,
            observaciones = @Observaciones,
            usuario_registro = @Usuario,
            fecha_registro = @FechaRegistro
        WHERE id_tracking = @IdTracking"

        Dim parameters() As MySqlParameter = {
            New MySqlParameter("@IdOC", Convert.ToInt32(cboNumeroOC.SelectedValue)),
            New MySqlParameter("@Evento", txtEvento.Text.Trim()),
            New MySqlParameter("@FechaEvento", dtpFechaEvento.Value),
            New MySqlParameter("@FechaEstimada", If(dtpFechaEstimada.Checked, CType(dtpFechaEstimada.Value, Object), DBNull.Value)),
            New MySqlParameter("@Ubicacion", txtUbicacion.Text.Trim()),
            New MySqlParameter("@Estado", cboEstado.Text),
            New MySqlParameter("@Observaciones", If(String.IsNullOrWhiteSpace(txtObservaciones.Text), DBNull.Value, CType(txtObservaciones.Text.Trim(), Object))),
            New MySqlParameter("@Usuario", txtUsuario.Text.Trim()),
            New MySqlParameter("@FechaRegistro", dtpFechaRegistro.Value),
            New MySqlParameter("@IdTracking", idTracking)
        }

        DatabaseHelper.ExecuteNonQuery(query, parameters)
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ' ============================================================================
    ' EVENTOS ESPECÍFICOS
    ' ============================================================================

    Private Sub cboNumeroOC_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboNumeroOC.KeyPress
        ' Control characters such as Backspace are let through at once.
        If Char.IsControl(e.KeyChar) Then Return

        Dim input As String = cboNumeroOC.Text
        For Each item In cboNumeroOC.Items
            If item.ToString().StartsWith(input & e.KeyChar, StringComparison.OrdinalIgnoreCase) Then
                Return
            End If
        Next
        e.Handled = False
    End Sub

    ' ============================================================================
    ' MANEJO DE TECLAS
    ' ============================================================================

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Ctrl+G saves through the button, so it goes through the same validation; Escape cancels.
        ' Returning True keeps the key from reaching the focused control.
        Select Case keyData
            Case Keys.Control Or Keys.G
                btnGuardar.PerformClick()
                Return True
            Case Keys.Escape
                btnCancelar.PerformClick()
                Return True
        End Select

        ' Any other key gets the form's default handling.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
