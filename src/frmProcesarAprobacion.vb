' Lets the logged-in user approve or reject one approval level of a purchase order and reports the
' outcome through the form's DialogResult. The constructor first sets captions for the chosen
' action, then reads the approval row and its order summary from MySQL into labels and instance
' fields. If no row is found it sets cargaFallida, which the Load handler checks to close the
' dialog. Load also checks permission through AprobacionHelper.UsuarioPuedeAprobar. Processing
' (button, F2 or Ctrl+Enter) validates the comment, asks for confirmation, checks permission again
' and calls AprobacionHelper.AprobarNivel or RechazarNivel; only success returns DialogResult.OK.
Imports MySql.Data.MySqlClient

Public Class frmProcesarAprobacion
    ''' <summary>
    ''' One shared trace source for every instance; event ids in the 3000s are informational, 8000s
    ''' warnings and 9000s errors.
    ''' </summary>
    Private Shared ReadOnly traceSource As New TraceSource("AprobacionHelper")

    ''' <summary>
    ''' Key of the approval row, given to the constructor and used by every query and helper call.
    ''' </summary>
    Private idAprobacion As Integer
    Private accionActual As TipoAccion
    Private idOC As Integer
    Private numeroOC As String
    Private usuarioAprobador As String
    ''' <summary>
    ''' Filled only when the load query returns a row; otherwise it stays 0 and numeroOC stays
    ''' Nothing, so later messages would show those defaults.
    ''' </summary>
    Private nivelActual As Integer
    ''' <summary>
    ''' Set only when the query finds no row; an exception during loading leaves it False.
    ''' </summary>
    Private cargaFallida As Boolean

    ''' <summary>
    ''' The chosen action drives the captions, the validation rules, the help text and which helper
    ''' method is called.
    ''' </summary>
    Public Enum TipoAccion
        Aprobar
        Rechazar
    End Enum

    Public Sub New(aprobacionId As Integer, accion As TipoAccion)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        idAprobacion = aprobacionId
        accionActual = accion

        ' Both calls run inside the constructor, before the Load event, so the form is filled
        ' before it is shown; a failed load can only be recorded here and acted on in Load.
        ConfigurarFormulario()
        CargarInformacionAprobacion()
    End Sub

    ''' <summary>
    ''' Configura el formulario según la acción (Aprobar/Rechazar)
    ''' </summary>
    Private Sub ConfigurarFormulario()
        ' Green button for approval, red for rejection; the comments label tells the user whether
        ' text is optional or required.
        Select Case accionActual
            Case TipoAccion.Aprobar
                Me.Text = "Aprobar Solicitud"
                btnProcesar.Text = "✓ Aprobar"
                btnProcesar.BackColor = Color.FromArgb(46, 204, 113)
                btnProcesar.ForeColor = Color.White
                lblTitulo.Text = "APROBAR SOLICITUD"
                lblComentarios.Text = "Comentarios (Opcional):"

            Case TipoAccion.Rechazar
                Me.Text = "Rechazar Solicitud"
                btnProcesar.Text = "✗ Rechazar"
                btnProcesar.BackColor = Color.FromArgb(231, 76, 60)
                btnProcesar.ForeColor = Color.White
                lblTitulo.Text = "RECHAZAR SOLICITUD"
                lblComentarios.Text = "Motivo del Rechazo:"
        End Select

        ' Agregar atajos de teclado
        btnProcesar.Text += " (F2)"
        btnCancelar.Text += " (Esc)"
    End Sub

    ''' <summary>
    ''' Carga la información de la aprobación consultando la BD
    ''' </summary>
    Private Sub CargarInformacionAprobacion()
        ' On an exception the error is logged and shown, but the dialog still opens with whatever
        ' labels were already set.
        Try
            traceSource.TraceEvent(TraceEventType.Information, 3001, $"Cargando información aprobación ID: {idAprobacion}")

            Using connection As New MySqlConnection(BDTools.cnString)
                connection.Open()

                ' Obtener información detallada de la aprobación
                Dim query As String = "
                    SELECT 
                        a.id_aprobacion,
                        a.id_oc,
                        a.nivel_aprobacion,
                        a.usuario_aprobador,
                        oc.numero_oc,
                        oc.total,
                        oc.tipo_compra,
                        oc.usuario_creacion as solicitante,
                        oc.fecha_creacion,
                        oc.observaciones,
                        (SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = a.id_oc) as total_niveles,
                        (SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = a.id_oc AND estado_aprobacion = 'APROBADO') as niveles_aprobados,
                        (SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = a.id_oc AND estado_aprobacion = 'RECHAZADO') as niveles_rechazados,
                        DATEDIFF(NOW(), a.fecha_asignacion) as dias_pendiente
                    FROM tbl_oc_aprobaciones a
                    INNER JOIN tbl_oc_ordenes_compra oc ON a.id_oc = oc.id_oc
                    WHERE a.id_aprobacion = @id_aprobacion"

                ' The query joins the approval to its order and counts all levels, approved levels
                ' and rejected levels of that same order through subqueries; dias_pendiente is the
                ' whole-day difference between now and the assignment date.
                Using cmd As New MySqlCommand(query, connection)
                    cmd.Parameters.AddWithValue("@id_aprobacion", idAprobacion)

                    Using reader As MySqlDataReader = cmd.ExecuteReader()
                        ' Only the first row is read; no row means the approval id does not exist.
                        If reader.Read() Then
                            ' Guardar datos en variables de instancia
                            idOC = Convert.ToInt32(reader("id_oc"))
                            numeroOC = reader("numero_oc").ToString()
                            usuarioAprobador = If(reader("usuario_aprobador") Is DBNull.Value, "No asignado", reader("usuario_aprobador").ToString())
                            nivelActual = Convert.ToInt32(reader("nivel_aprobacion"))

                            ' Mostrar información básica SIN descripción completa
                            lblOC.Text = $"OC N°: {numeroOC}"
                            ' For example nivel_aprobacion 2 with three approval rows for the
                            ' order shows "Nivel: 2 de 3".
                            lblNivel.Text = $"Nivel: {nivelActual} de {reader("total_niveles").ToString()}"
                            lblSolicitante.Text = $"Solicitante: {reader("solicitante").ToString()}"
                            ' "C2" formats with the current culture's currency symbol and two
                            ' decimals.
                            lblMonto.Text = $"Monto: {Convert.ToDecimal(reader("total")).ToString("C2")}"

                            lblTipoCompra.Text = $"Tipo: {reader("tipo_compra").ToString()}"

                            ' Información de estado del proceso
                            Dim nivelesAprobados As Integer = Convert.ToInt32(reader("niveles_aprobados"))
                            Dim nivelesRechazados As Integer = Convert.ToInt32(reader("niveles_rechazados"))
                            Dim totalNiveles As Integer = Convert.ToInt32(reader("total_niveles"))
                            Dim diasPendiente As Integer = Convert.ToInt32(reader("dias_pendiente"))

                            ' Construir texto de estado
                            Dim estadoTexto As New List(Of String)

                            ' Only non-zero parts are listed; with 1 approved, 0 rejected and 3
                            ' days pending the label reads "✓ 1 nivel(es) aprobado(s) • ⏰ 3 día(s)
                            ' pendiente", and with all zero it is empty.
                            If nivelesAprobados > 0 Then
                                estadoTexto.Add($"✓ {nivelesAprobados} nivel(es) aprobado(s)")
                            End If

                            If nivelesRechazados > 0 Then
                                estadoTexto.Add($"✗ {nivelesRechazados} nivel(es) rechazado(s)")
                            End If

                            If diasPendiente > 0 Then
                                estadoTexto.Add($"⏰ {diasPendiente} día(s) pendiente")
                            End If

                            ' Mostrar estado en el nuevo label
                            lblEstado.Text = String.Join(" • ", estadoTexto)

                            ' Tooltip para información adicional en OC
                            Dim tooltip As New ToolTip()
                            ' The order id and creation time go into a tooltip instead of the
                            ' label.
                            tooltip.SetToolTip(lblOC, $"ID: {idOC} • Creada: {Convert.ToDateTime(reader("fecha_creacion")).ToString("dd/MM/yyyy HH:mm")}")

                            ' Tooltip para solicitante con observaciones
                            If Not reader("observaciones") Is DBNull.Value Then
                                ' The solicitante tooltip is added only when the order has
                                ' observations.
                                tooltip.SetToolTip(lblSolicitante, $"Observaciones: {reader("observaciones").ToString()}")
                            End If

                        Else
                            ' No se encontró la aprobación
                            traceSource.TraceEvent(TraceEventType.Error, 9002, $"No se encontró aprobación ID: {idAprobacion}")

                            ' The dialog is not closed here; Load sees cargaFallida and closes it.
                            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se encontró la información de la aprobación.", MessageBoxEffects.MessageType.ErrorType)

                            Me.DialogResult = DialogResult.Cancel
                            cargaFallida = True
                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' Logging a EventLog + consola
            EventLogHelper.LogError("Error al cargar información de aprobación", ex, $"id_aprobacion={idAprobacion}")
            traceSource.TraceEvent(TraceEventType.Error, 9003, $"Error cargando aprobación: {ex.Message}")

            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar información: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Checks run in order: rejection needs a non-blank reason, then the 500-character limit, then
    ''' a Yes/No confirmation, and only then ProcesarAccion.
    ''' </summary>
    Private Sub BtnProcesar_Click(sender As Object, e As EventArgs) Handles btnProcesar.Click
        ' Validaciones
        If accionActual = TipoAccion.Rechazar AndAlso String.IsNullOrWhiteSpace(txtComentarios.Text.Trim()) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe ingresar un motivo para el rechazo", MessageBoxEffects.MessageType.Warning)
            txtComentarios.Focus()
            Return
        End If

        ' Validar longitud de comentarios
        If txtComentarios.Text.Trim().Length > 500 Then
            ' Length is measured after Trim, so surrounding spaces do not count, unlike the live
            ' counter in TxtComentarios_TextChanged.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Los comentarios no pueden exceder los 500 caracteres", MessageBoxEffects.MessageType.Warning)
            Return
        End If

        ' Confirmación para acciones críticas
        Dim mensaje As String = ""
        Dim icono As MessageBoxIcon = MessageBoxIcon.Question

        Select Case accionActual
            Case TipoAccion.Aprobar
                mensaje = $"¿Está seguro de APROBAR el nivel {nivelActual} de la OC {numeroOC}?"
                icono = MessageBoxIcon.Question
            Case TipoAccion.Rechazar
                ' Rejection gets a stronger warning and an exclamation icon because the helper
                ' rejects every pending level.
                mensaje = $"¿Está seguro de RECHAZAR el nivel {nivelActual} de la OC {numeroOC}?" & Environment.NewLine & Environment.NewLine &
                          "ESTA ACCIÓN RECHAZARÁ TODOS LOS NIVELES PENDIENTES Y NO SE PODRÁ DESHACER."
                icono = MessageBoxIcon.Exclamation
        End Select

        ' Me as owner keeps the confirmation modal over this form; answering No leaves everything
        ' unchanged.
        Dim resultado As DialogResult = MessageBox.Show(Me, mensaje, "Confirmar Acción", MessageBoxButtons.YesNo, icono)
        If resultado = DialogResult.No Then Exit Sub

        ' Procesar la acción
        ProcesarAccion()
    End Sub

    ''' <summary>
    ''' Procesa la aprobación o rechazo
    ''' </summary>
    Private Sub ProcesarAccion()
        ' Permission is checked again right before writing, so an approval handled elsewhere since
        ' Load is caught here and the dialog closes with Cancel.
        Try
            Dim exito As Boolean = False
            Dim usuarioActual As String = ObtenerUsuarioActual()

            ' Verificar que el usuario puede aprobar antes de procesar
            If Not AprobacionHelper.UsuarioPuedeAprobar(idAprobacion, usuarioActual) Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No tiene permisos para realizar esta acción o la aprobación ya fue procesada.", MessageBoxEffects.MessageType.Warning)
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
                Exit Sub
            End If

            ' Cambiar cursor y deshabilitar botones
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            btnProcesar.Enabled = False
            btnCancelar.Enabled = False

            ' Ejecutar acción según el tipo
            Select Case accionActual
                Case TipoAccion.Aprobar
                    traceSource.TraceEvent(TraceEventType.Information, 3002, $"Aprobando nivel {nivelActual} de OC {numeroOC}")
                    ' Comments are trimmed before saving; an empty comment is accepted for
                    ' approval.
                    exito = AprobacionHelper.AprobarNivel(idAprobacion, txtComentarios.Text.Trim(), usuarioActual)

                Case TipoAccion.Rechazar
                    traceSource.TraceEvent(TraceEventType.Information, 3003, $"Rechazando nivel {nivelActual} de OC {numeroOC}")
                    exito = AprobacionHelper.RechazarNivel(idAprobacion, txtComentarios.Text.Trim(), usuarioActual)
            End Select

            ' Restaurar cursor y botones
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnProcesar.Enabled = True
            btnCancelar.Enabled = True

            ' Success closes with OK so the caller can refresh; failure keeps the form open with
            ' buttons enabled so the user can retry.
            If exito Then
                traceSource.TraceEvent(TraceEventType.Information, 3004, $"Acción completada exitosamente para OC {numeroOC}")

                Dim mensaje As String = ""
                Select Case accionActual
                    Case TipoAccion.Aprobar
                        mensaje = $"Nivel {nivelActual} aprobado exitosamente."
                    Case TipoAccion.Rechazar
                        mensaje = $"Nivel {nivelActual} rechazado. Todos los niveles pendientes han sido rechazados."
                End Select

                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, mensaje, MessageBoxEffects.MessageType.Hability)
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                traceSource.TraceEvent(TraceEventType.Error, 9004, $"Error procesando acción para OC {numeroOC}")

                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo procesar la solicitud. Verifique los logs para más detalles.", MessageBoxEffects.MessageType.ErrorType)
            End If

        Catch ex As Exception
            ' Logging a EventLog + consola
            EventLogHelper.LogError("Error al procesar aprobación", ex, $"id_aprobacion={idAprobacion}")

            ' Restaurar cursor y botones en caso de error
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnProcesar.Enabled = True
            btnCancelar.Enabled = True

            traceSource.TraceEvent(TraceEventType.Error, 9005, $"Excepción procesando acción: {ex.Message}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al procesar la aprobación: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' The acting user is the global login name, used both for permission checks and for recording
    ''' the action.
    ''' </summary>
    Private Function ObtenerUsuarioActual() As String
        ' Usar la variable global BDTools._usuarioLogueado
        Return BDTools._usuarioLogueado
    End Function

    ''' <summary>
    ''' Cancela el procesamiento
    ''' </summary>
    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Confirmar cancelación si hay texto escrito
        If txtComentarios.Text.Trim().Length > 0 Then
            ' The confirmation appears only if the comment box has non-blank text; otherwise the
            ' dialog closes directly.
            Dim resultado As DialogResult = MessageBox.Show(Me, "¿Desea cancelar sin guardar los cambios?",
                                                           "Confirmar Cancelación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If resultado = DialogResult.No Then Exit Sub
        End If

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validaciones adicionales al cargar el formulario
    ''' </summary>
    Private Sub FrmProcesarAprobacion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Handles the not-found case recorded by the constructor, since the dialog is closed only
        ' once it is loading.
        If cargaFallida Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Return
        End If

        ' Verificar permisos del usuario
        If Not VerificarPermisos() Then
            ' A user without permission is told so and the dialog closes with Cancel.
            traceSource.TraceEvent(TraceEventType.Warning, 8002, $"Usuario sin permisos para aprobación ID: {idAprobacion}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No tiene permisos para procesar esta aprobación.", MessageBoxEffects.MessageType.Warning)
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If

        ' Establecer foco en comentarios
        txtComentarios.Select()
    End Sub

    ''' <summary>
    ''' Any exception while checking is logged and treated as no permission, so errors deny access.
    ''' </summary>
    Private Function VerificarPermisos() As Boolean
        Try
            Dim usuarioActual As String = ObtenerUsuarioActual()

            ' Usar el método integrado de AprobacionHelper
            Return AprobacionHelper.UsuarioPuedeAprobar(idAprobacion, usuarioActual)

        Catch ex As Exception
            ' Logging a EventLog + consola
            EventLogHelper.LogError("Error al verificar permisos de aprobación", ex, $"id_aprobacion={idAprobacion}")
            traceSource.TraceEvent(TraceEventType.Error, 9006, $"Error verificando permisos: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shortcuts inside the comment box: F2 processes, Escape cancels, Ctrl+Enter processes; plain
    ''' Enter reaches the text box unchanged.
    ''' </summary>
    Private Sub TxtComentarios_KeyDown(sender As Object, e As KeyEventArgs) Handles txtComentarios.KeyDown
        ' Atajos de teclado
        Select Case e.KeyCode
            Case Keys.F2
                BtnProcesar_Click(sender, e)
                e.Handled = True
            Case Keys.Escape
                BtnCancelar_Click(sender, e)
                e.Handled = True
            Case Keys.Enter
                If e.Control Then
                    BtnProcesar_Click(sender, e)
                    e.Handled = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Live counter against the 500-character limit; it uses the untrimmed length, so spaces count
    ''' here.
    ''' </summary>
    Private Sub TxtComentarios_TextChanged(sender As Object, e As EventArgs) Handles txtComentarios.TextChanged
        ' Contador de caracteres (opcional)
        Dim caracteres As Integer = txtComentarios.Text.Length
        lblContador.Text = $"{caracteres}/500 caracteres"

        ' Cambiar color cuando se acerca al límite
        If caracteres > 450 Then
            lblContador.ForeColor = Color.Red
        ElseIf caracteres > 400 Then
            lblContador.ForeColor = Color.Orange
        Else
            lblContador.ForeColor = Color.Gray
        End If

        ' Habilitar/deshabilitar botón según validaciones
        If accionActual = TipoAccion.Rechazar Then
            ' For rejection the button stays disabled while the box is empty; text made only of
            ' spaces enables it, and the click handler then rejects it as blank.
            btnProcesar.Enabled = caracteres > 0
        End If
    End Sub

    ''' <summary>
    ''' Form-level keys: Escape goes through the same cancel confirmation, F1 shows help.
    ''' </summary>
    Private Sub FrmProcesarAprobacion_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            BtnCancelar_Click(sender, e)
        ElseIf e.KeyCode = Keys.F1 Then
            ' Ayuda con F1
            MostrarAyuda()
        End If
    End Sub

    ''' <summary>
    ''' Help lists the rules of the current action followed by the common shortcut list, shown
    ''' through MessageBoxEffects in the main form's message label.
    ''' </summary>
    Private Sub MostrarAyuda()
        Dim textoAyuda As String = ""

        Select Case accionActual
            Case TipoAccion.Aprobar
                textoAyuda = "APROBAR SOLICITUD:" & Environment.NewLine & Environment.NewLine &
                             "• Al aprobar, la solicitud pasa al siguiente nivel de aprobación." & Environment.NewLine &
                             "• Si es el último nivel, la OC será marcada como APROBADA." & Environment.NewLine &
                             "• Los comentarios son opcionales pero recomendados."

            Case TipoAccion.Rechazar
                textoAyuda = "RECHAZAR SOLICITUD:" & Environment.NewLine & Environment.NewLine &
                             "• Al rechazar, TODOS los niveles pendientes serán rechazados." & Environment.NewLine &
                             "• Esta acción NO se puede deshacer." & Environment.NewLine &
                             "• La OC será marcada como RECHAZADA." & Environment.NewLine &
                             "• El motivo del rechazo es obligatorio."
        End Select

        textoAyuda += Environment.NewLine & Environment.NewLine &
                      "ATAJOS DE TECLADO:" & Environment.NewLine &
                      "• F2: Procesar acción" & Environment.NewLine &
                      "• Ctrl+Enter: Procesar acción" & Environment.NewLine &
                      "• Esc: Cancelar" & Environment.NewLine &
                      "• F1: Mostrar esta ayuda"

        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, textoAyuda, MessageBoxEffects.MessageType.Hability)
    End Sub

End Class
