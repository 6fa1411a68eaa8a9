' Builds and shows, for the current petty-cash box, a modal dialog that records a cash assignment,
' optionally funded from another open cash box. On save it inserts the assignment and, when an
' origin box is chosen, records an egress in that box and writes the egress id back onto the
' assignment, all inside one transaction. Only after the commit does it refresh the historical
' list and the delivered total. The CajaChicaEstados module holds the numeric state codes, their
' names, the allowed transitions with their role checks and audit action names, and two helpers
' that detect an administrator or ask for an administrator PIN.
Imports System.IO
Imports System.Security.Cryptography
Imports MySql.Data.MySqlClient
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Globalization
Imports System.Reflection

Partial Public Class CajaChica
    Inherits DockContent
    Private Sub cmdNuevaAsignacion_Click(sender As Object, e As EventArgs)
        ' Guard before anything is built: when assignments cannot be edited the method returns
        ' without creating the dialog.
        If Not PuedeEditarAsignaciones() Then
            MessageBox.Show("La caja chica está cerrada. No se pueden agregar asignaciones.",
                            "Caja Cerrada", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' A new dialog is created on every click and disposed right after ShowDialog returns, so
        ' no control or handler outlives one use.
        Dim frm As New Form()
        frm.Text = "Nueva Asignación"
        frm.Size = New Size(640, 420)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.FormBorderStyle = FormBorderStyle.FixedDialog
        frm.MaximizeBox = False
        frm.MinimizeBox = False
        frm.BackColor = Color.White

        Dim dtp As New DateTimePicker()
        dtp.Value = Now

        Dim LabelFechaHora As New Label()
        LabelFechaHora.Text = "Fecha y hora"
        LabelFechaHora.Location = New Point(10, 20)
        LabelFechaHora.Size = New Size(250, 25)

        Dim ComboCajas As New ComboBox()
        ComboCajas.Location = New Point(10, 70)
        ComboCajas.Size = New Size(250, 30)
        ComboCajas.Font = New Font("PROGRAMAS", 14)
        ComboCajas.DropDownStyle = ComboBoxStyle.DropDownList
        ' Each open box becomes an item that displays its serie and user and carries the serie as
        ' its value; ObtenerCajaOrigen and the SelectedIndexChanged handler read that value back.
        For Each fila As DataRow In CajaChicaOrigen.CajasAbiertas().Rows
            ComboCajas.Items.Add(New ComboBoxItem("Caja nro " & fila("serie").ToString() & " — " & fila("Usuario").ToString(), CInt(fila("serie"))))
        Next

        Dim TextBoxMonto As New TextBox()
        TextBoxMonto.Location = New Point(320, 70)
        TextBoxMonto.Size = New Size(200, 30)
        TextBoxMonto.Font = New Font("PROGRAMAS", 16)
        TextBoxMonto.TextAlign = HorizontalAlignment.Right
        TextBoxMonto.Text = ""
        TextBoxMonto.SelectionStart = TextBoxMonto.Text.Length

        Dim LabelMonto As New Label()
        LabelMonto.Text = "Monto entregado S/"
        LabelMonto.Location = New Point(320, 20)
        LabelMonto.Size = New Size(200, 25)

        Dim ComboTipo As New ComboBox()
        ComboTipo.Location = New Point(10, 130)
        ComboTipo.Size = New Size(500, 30)
        ComboTipo.Font = New Font("PROGRAMAS", 14)

        Dim LabelTipo As New Label()
        LabelTipo.Text = "Tipo"
        LabelTipo.Location = New Point(10, 110)
        LabelTipo.Size = New Size(250, 20)

        Dim TextBoxDefinicion As New TextBox()
        TextBoxDefinicion.Location = New Point(10, 185)
        TextBoxDefinicion.Size = New Size(500, 30)
        TextBoxDefinicion.Font = New Font("PROGRAMAS", 14)

        Dim LabelDefinicion As New Label()
        LabelDefinicion.Text = "Definición"
        LabelDefinicion.Location = New Point(10, 165)
        LabelDefinicion.Size = New Size(200, 20)

        Dim ButtonGuardar As New Button()
        ButtonGuardar.Text = "Guardar"
        ButtonGuardar.Location = New Point(350, 320)
        ButtonGuardar.Size = New Size(100, 40)
        ButtonGuardar.BackColor = Color.Black
        ButtonGuardar.ForeColor = Color.White
        ButtonGuardar.Font = New Font("CAMBRIA", 14)

        frm.Controls.Add(dtp)
        frm.Controls.Add(LabelFechaHora)
        frm.Controls.Add(TextBoxMonto)
        frm.Controls.Add(ComboCajas)
        frm.Controls.Add(LabelMonto)
        frm.Controls.Add(ComboTipo)
        frm.Controls.Add(LabelTipo)
        frm.Controls.Add(TextBoxDefinicion)
        frm.Controls.Add(LabelDefinicion)
        frm.Controls.Add(ButtonGuardar)

        ' Yields (idCaja, serie) for the chosen origin, or (0, 0) when nothing is selected or the
        ' serie is not positive. Callers treat an idCaja of 0 as "no origin box", which skips the
        ' cash check, the egress and the link, and stores NULL origin columns; a serie that
        ' GetIdCajaFromSerie maps to 0 is handled the same way.
        Dim ObtenerCajaOrigen As Func(Of Tuple(Of Integer, Integer)) =
            Function()
                Dim item = TryCast(ComboCajas.SelectedItem, ComboBoxItem)
                If item Is Nothing Then Return Tuple.Create(0, 0)
                Dim serie As Integer = CInt(item.Value)
                If serie <= 0 Then Return Tuple.Create(0, 0)
                Return Tuple.Create(GetIdCajaFromSerie(serie), serie)
            End Function

        ' Removes one leading dot after trimming. Setting Text raises TextChanged again, so "..5"
        ' becomes ".5" and then "5"; the caret is moved to the end because assigning Text resets
        ' it.
        AddHandler TextBoxMonto.TextChanged,
            Sub(s, ev)
                Dim text = TextBoxMonto.Text.Trim()
                If text.StartsWith(".") Then
                    TextBoxMonto.Text = text.Substring(1)
                    TextBoxMonto.SelectionStart = TextBoxMonto.Text.Length
                End If
            End Sub

        AddHandler ComboCajas.SelectedIndexChanged,
            Sub(s, ev)
                ' Runs on every selection change and only warns; it does not block the selection,
                ' and the save handler repeats the cash check on its own.
                Dim serieSeleccionada = DirectCast(ComboCajas.SelectedItem, ComboBoxItem).Value
                If serieSeleccionada > 0 Then
                    Dim idCajaParaConsulta = GetIdCajaFromSerie(serieSeleccionada)
                    If idCajaParaConsulta > 0 Then
                        Dim efectivoDisponible = CajaChicaOrigen.EfectivoDisponible(idCajaParaConsulta)
                        Dim montoActual As Decimal
                        ' Commas are stripped before parsing, so "1,250.00" is read as 1250.00;
                        ' text that still fails to parse produces no warning at all.
                        If Decimal.TryParse(TextBoxMonto.Text.Replace(",", ""), montoActual) Then
                            If montoActual > efectivoDisponible Then
                                MessageBox.Show(
                                    "El monto de efectivo entregado excede el disponible en la caja seleccionada." & vbCrLf &
                                    "Efectivo disponible: " & efectivoDisponible.ToString("#,0.00"),
                                    "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End If
                        End If
                    End If
                End If
            End Sub

        AddHandler ButtonGuardar.Click,
            Sub(s, ev)
                Try
                    Dim monto As Decimal = 0D
                    ' NumberStyles.Any with the current culture also accepts group separators and
                    ' currency symbols; unparsable text, zero and negative amounts are all
                    ' rejected here before any database access.
                    If Not Decimal.TryParse(TextBoxMonto.Text.Trim(), NumberStyles.Any, CultureInfo.CurrentCulture, monto) OrElse Not (monto > 0D) Then
                        MessageBox.Show("Ingrese un monto válido mayor que 0.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        TextBoxMonto.Focus()
                        Return
                    End If
                    Dim origen As Tuple(Of Integer, Integer) = ObtenerCajaOrigen()
                    Dim idCajaOrigen As Integer = origen.Item1
                    Dim nroCajaOrigen As Integer = origen.Item2
                    Dim idMedio As Integer = 0
                    Dim tx As MySqlTransaction
                    Dim idMovimiento As Integer
                    Dim mensaje As String
                    ' Origin-specific checks run before the transaction opens. If
                    ' EfectivoDisponible throws, the error is logged and the amount check is
                    ' skipped, so the save continues.
                    If idCajaOrigen > 0 Then
                        Dim efectivo As Decimal = 0D
                        Dim validado As Boolean = True
                        Try
                            efectivo = CajaChicaOrigen.EfectivoDisponible(idCajaOrigen)
                        Catch ex As Exception
                            validado = False
                            EventLogHelper.LogError("CajaChica: no se pudo validar efectivo disponible", ex, Nothing)
                        End Try
                        ' Example: the origin box has 300.00 in cash and 350.00 is requested, so
                        ' the save stops here and focus returns to the amount box.
                        If validado AndAlso monto > efectivo Then
                            MessageBox.Show(String.Format("La caja nro {0} tiene S/ {1} en efectivo; ", nroCajaOrigen, Format(efectivo, "##,##0.00")) &
                                            String.Format("no alcanza para entregar S/ {0}.", Format(monto, "##,##0.00")) &
                                            vbCrLf & vbCrLf & "Revise el arqueo de esa caja o elija otro origen.",
                                            "Efectivo insuficiente", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            TextBoxMonto.Focus()
                            Return
                        End If
                        ' A medium id of 0 aborts the save before any write, because the egress in
                        ' the origin box needs it.
                        idMedio = CajaChicaOrigen.IdMedioEntrega()
                        If idMedio = 0 Then
                            MessageBox.Show("No se pudo obtener el medio «ENTREGA A CAJA CHICA» en tbl_metodos.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return
                        End If
                    End If
                    tx = Nothing
                    idMovimiento = 0
                    Try
                        ' Every write below shares this transaction, so the assignment, the egress
                        ' and the link become visible together or not at all.
                        tx = DatabaseHelper.BeginTransaction()
                        ' The assignment belongs to IdCajaActual(); @cajah and @serie receive
                        ' Nothing when no origin box was chosen.
                        EjecutarNonQueryTx(tx, "INSERT INTO tbl_cajachica_asignaciones (id_caja, fecha, monto, tipo, descripcion, usuario, id_cajah, caja_serie) VALUES (@idcaja, @fecha, @monto, @tipo, @desc, @usuario, @cajah, @serie)",
                                           New MySqlParameter() {
                                               P("@idcaja", IdCajaActual()),
                                               P("@fecha", dtp.Value),
                                               MySqlParameterHelper.CreateDecimalParameter("@monto", monto),
                                               P("@tipo", ComboTipo.Text),
                                               P("@desc", TextBoxDefinicion.Text),
                                               P("@usuario", UsuarioAuditoria()),
                                               P("@cajah", If(idCajaOrigen > 0, CObj(idCajaOrigen), Nothing)),
                                               P("@serie", If(idCajaOrigen > 0, CObj(nroCajaOrigen), Nothing))})
                        ' LAST_INSERT_ID is read through the same transaction, so it returns the
                        ' id generated by the insert just above; that id is passed to the egress
                        ' and used to update the row.
                        Dim idAsignacion As Integer = Convert.ToInt32(EjecutarScalarTx(tx, "SELECT LAST_INSERT_ID()", New MySqlParameter() {}))
                        If idCajaOrigen > 0 Then
                            Dim gestor As String = ObtenerGestorParaGuardar()
                            If String.IsNullOrWhiteSpace(gestor) Then gestor = TxtUsuario.Text.Trim()
                            ' Example: with IdCajaActual() = 12, gestor "gestor1" and definition
                            ' "pago sunat", the text is "ENTREGA A CAJA CHICA #12 GESTOR1: PAGO
                            ' SUNAT". When ObtenerGestorParaGuardar returns blank, TxtUsuario
                            ' supplies the name.
                            Dim descripcion As String = String.Format("ENTREGA A CAJA CHICA #{0} {1}: {2}", IdCajaActual(), gestor, TextBoxDefinicion.Text.Trim()).Trim().ToUpper()
                            idMovimiento = CajaChicaOrigen.RegistrarEgreso(tx, idCajaOrigen, idMedio, IdCajaActual(), idAsignacion, monto, descripcion, UsuarioAuditoria())
                            ' Stores the origin movement id in cajad_sec so the assignment points
                            ' to the egress that funded it.
                            EjecutarNonQueryTx(tx, "UPDATE tbl_cajachica_asignaciones SET cajad_sec = @sec WHERE id = @id",
                                               New MySqlParameter() {P("@sec", idMovimiento), P("@id", idAsignacion)})
                        End If
                        DatabaseHelper.CommitTransaction(tx)
                        ' Clearing tx after a successful commit keeps the catch block from rolling
                        ' back a committed transaction; if the commit itself throws, tx is still
                        ' set and a rollback is attempted.
                        tx = Nothing
                    Catch ex As Exception
                        ' Rollback errors are swallowed so the bare Throw rethrows the original
                        ' exception. The outer catch then shows its message and the dialog stays
                        ' open.
                        If tx IsNot Nothing Then
                            Try
                                DatabaseHelper.RollbackTransaction(tx)
                            Catch
                            End Try
                        End If
                        Throw
                    End Try
                    ' The refreshes run only after a commit, so a failed save never reloads
                    ' partial data.
                    CargarAsignacionesHistoricas()
                    ActualizarMontoEntregadoDesdeAsignaciones()
                    mensaje = "Asignación registrada."
                    If idCajaOrigen > 0 Then mensaje = mensaje & vbCrLf & String.Format("Egreso anotado en caja nro {0} (mov. {1}).", nroCajaOrigen, idMovimiento)
                    MessageBox.Show(mensaje, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Closing happens only on success; every validation or error path returns with
                    ' the dialog still open for correction.
                    frm.Close()
                Catch ex As Exception
                    MessageBox.Show("Error al guardar asignación: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Sub

        ' ComboTipo keeps the default DropDown style, so these entries are suggestions and
        ' whatever text is typed is saved as tipo.
        ComboTipo.Items.Add("CONTOMAT")
        ComboTipo.Items.Add("CLOUD CONTOMAT")
        ComboTipo.Items.Add("SUNAT")
        ComboTipo.Items.Add("GOOGLE AI PREMIUM")
        ComboTipo.Items.Add("WSP")

        frm.ShowDialog()
        frm.Dispose()
    End Sub
End Class

''' <summary>
''' Estados formales del ciclo de vida de una caja chica.
''' </summary>
''' <remarks>
''' Transiciones: BORRADOR → LIQUIDADA; LIQUIDADA → CERRADA; cualquiera de
''' ellos → ANULADA.
''' </remarks>
Module CajaChicaEstados
    ''' <summary>
    ''' ENVIADA, APROBADA and OBSERVADA have names and audit actions, but DestinosValidos never
    ''' offers them as targets, so this flow cannot reach them.
    ''' </summary>
    Public Const EST_BORRADOR As Integer = 0
    Public Const EST_ENVIADA As Integer = 1
    Public Const EST_APROBADA As Integer = 2
    Public Const EST_CERRADA As Integer = 3
    Public Const EST_OBSERVADA As Integer = 4
    Public Const EST_LIQUIDADA As Integer = 5
    Public Const EST_ANULADA As Integer = 99

    ''' <summary>Nombre visible del estado.</summary>
    Public Function NombreEstado(code As Integer) As String
        Select Case code
            Case EST_BORRADOR : Return "BORRADOR"
            Case EST_ENVIADA : Return "ENVIADA A REVISIÓN"
            Case EST_APROBADA : Return "APROBADA"
            Case EST_CERRADA : Return "CERRADA"
            Case EST_OBSERVADA : Return "OBSERVADA"
            Case EST_LIQUIDADA : Return "LIQUIDADA"
            Case EST_ANULADA : Return "ANULADA"
            ' Unknown codes still get a label, e.g. 7 gives "ESTADO 7".
            Case Else : Return "ESTADO " & CStr(code)
        End Select
    End Function

    Public Function TodosLosEstados() As List(Of KeyValuePair(Of Integer, String))
        Dim l As New List(Of KeyValuePair(Of Integer, String))
        ' Only the four states of the flow are listed, in flow order, each paired with its display
        ' name.
        For Each c In New Integer() {EST_BORRADOR, EST_LIQUIDADA, EST_CERRADA, EST_ANULADA}
            l.Add(New KeyValuePair(Of Integer, String)(c, NombreEstado(c)))
        Next
        Return l
    End Function

    ''' <summary>Solo BORRADOR admite edición.</summary>
    Public Function EsEditable(code As Integer) As Boolean
        Return code = EST_BORRADOR
    End Function

    ''' <summary>Transiciones permitidas del flujo.</summary>
    Public Function DestinosValidos(desde As Integer) As Integer()
        ' ANULADA and every unlisted code return an empty array, which makes them terminal for
        ' PuedeTransicionar.
        Select Case desde
            Case EST_BORRADOR : Return New Integer() {EST_LIQUIDADA, EST_ANULADA}
            Case EST_LIQUIDADA : Return New Integer() {EST_CERRADA, EST_ANULADA}
            Case EST_CERRADA : Return New Integer() {EST_ANULADA}
            Case Else : Return New Integer() {}
        End Select
    End Function

    Private Function EsAdministrador(rol As String) As Boolean
        ' The comparison trims and ignores case, so " administrador " matches; Nothing gives
        ' False. Only ADMINISTRADOR is accepted here, not SUPERADMIN.
        Return rol IsNot Nothing AndAlso rol.Trim().ToUpper() = "ADMINISTRADOR"
    End Function

    ''' <summary>Sólo LIQUIDADA puede ser solicitada por cualquier gestor.
    ''' Cerrar y Anular son administrativas.</summary>
    Public Function RolPuede(rol As String, destino As Integer) As Boolean
        ' Liquidation is open to any role string, including Nothing; every other target requires
        ' an administrator.
        If destino = EST_LIQUIDADA Then Return True
        Return EsAdministrador(rol)
    End Function

    Public Function PuedeTransicionar(desde As Integer, hacia As Integer, rol As String) As Boolean
        ' Staying in the same state is always allowed, whatever the role, e.g. (3, 3, Nothing)
        ' gives True. Otherwise the target must be listed for the source and the role must be
        ' allowed: LIQUIDADA to CERRADA passes for "ADMINISTRADOR" and fails for any other role.
        If desde = hacia Then Return True
        If Array.IndexOf(DestinosValidos(desde), hacia) < 0 Then Return False
        Return RolPuede(rol, hacia)
    End Function

    Public Function AccionAuditoria(destino As Integer) As String
        Select Case destino
            Case EST_ENVIADA : Return "ENVIAR_REVISION"
            Case EST_OBSERVADA : Return "OBSERVAR"
            Case EST_APROBADA : Return "APROBAR"
            Case EST_LIQUIDADA : Return "LIQUIDAR"
            Case EST_CERRADA : Return "CERRAR"
            Case EST_ANULADA : Return "ANULAR"
            Case Else : Return "MODIFICAR"
        End Select
    End Function

    ''' <summary>
    ''' True si la operación puede ejecutarse SIN PIN adicional.
    ''' Reglas: (1) admin (rol ADMINISTRADOR/SUPERADMIN o BDTools._usuarioLogueado="admin");
    ''' (2) permiso explícito vía PermisosHelper.
    ''' </summary>
    Public Function EsAdministradorActual() As Boolean
        ' Nothing is turned into "" before trimming. Any one of three identity tests grants access
        ' immediately; otherwise the explicit permission decides, and an exception from that check
        ' counts as no permission.
        Dim rol As String = UCase(Trim(If(Declaraciones.Rol, "")))
        If rol = "ADMINISTRADOR" OrElse rol = "SUPERADMIN" OrElse
           LCase(Trim(If(BDTools._usuarioLogueado, ""))) = "admin" Then
            Return True
        End If
        Try
            Return PermisosHelper.PuedeVer("finanzas.cajachica.cerrar")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pide PIN de administrador vía frmAutorizacion.
    ''' Devuelve el login del aprobador, o "" si canceló o el PIN no es de admin.
    ''' </summary>
    Public Function PedirPinAdministrador(owner As IWin32Window,
                                          referencia As String,
                                          detalle As String) As String
        Try
            ' A dialog that is cancelled, or that returns OK without Autorizado set, yields ""
            ' without any database query.
            Using f As New frmAutorizacion("CERRARCAJACHICA", referencia, detalle)
                If f.ShowDialog(owner) <> DialogResult.OK OrElse Not f.Autorizado Then Return ""
                Dim login As String = f.SupervisorIdentificado
                Dim rolApr As String = ""
                ' The approver's role is looked up by the login returned by the dialog. A lookup
                ' failure leaves rolApr empty, so the PIN is then rejected unless the login itself
                ' is "admin".
                Try
                    rolApr = UCase(Trim(Convert.ToString(DatabaseHelper.ExecuteScalar(
                        "SELECT IFNULL(ROL,'') FROM tbl_usuarios WHERE id=@u",
                        New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", If(login, ""), Nothing)}))))
                Catch
                End Try
                If rolApr <> "ADMINISTRADOR" AndAlso rolApr <> "SUPERADMIN" AndAlso
                   LCase(Trim(If(login, ""))) <> "admin" Then
                    ' A rejected non-admin PIN is recorded with a False outcome before the warning
                    ' is shown and "" is returned.
                    AutorizacionService.Anotar("CERRARCAJACHICA", login, referencia,
                                                "PIN no-admin: rechazado", False)
                    MessageBox.Show("El PIN debe ser de un ADMINISTRADOR.",
                                    "Autorización", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return ""
                End If
                Return login
            End Using
        Catch ex As Exception
            ' Any failure is logged with the reference and reported as "", which callers cannot
            ' tell apart from a cancellation.
            EventLogHelper.LogError("CajaChicaEstados.PedirPinAdministrador", ex, referencia)
            Return ""
        End Try
    End Function

End Module
