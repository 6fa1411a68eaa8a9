' Holds the petty-cash form's button and event handlers, plus small in-memory models for document
' types, providers and looked-up documents. The largest piece builds an allocation dialog in code.
' It lists open cash boxes as sources and computes balances in cents from tbl_c_chica movements.
' It then records an income in the active box, a new header row and an expense in the source box.
' Print, PDF and Excel actions all require a numeric header number in LblNumero first. Closing the
' form autosaves through Guardar. Paying a purchase document fills an empty grid row and links it
' to the purchase id through the row's Tag.
Imports System.Drawing.Printing
Imports MySql.Data.MySqlClient

Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "Campos y Tipos Privados"
#End Region

#Region "Constantes"
    ' Columnas del grid
    ' 0: ID oculto, 1: Doc (combo), 2: Serie (combo), 3: Número,
    ' 4: Proveedor ID (oculto), 5: Proveedor (combo), 6: Monto, 7: Acción, 8: Tipo doc oculto, 9: Id compra, 10: Descripción, 11: Enviar Caja.
    ' Total de columnas del grid
#End Region

    ''' <summary>
    ''' Cache entry for one document type, with the upper-case text and the invoice/receipt flags
    ''' precomputed once so grid events can read them without recalculating per row.
    ''' </summary>
    Private Class TipoDocumentoCache
        ' Id del documento como está almacenado en la tabla (ej. "01", "FC")
        Public Property Id As String

        ' Descripción visual (se muestra en el ComboBox)
        Public Property Descripcion As String

        ' Descripción en mayúsculas, pre-calculada para evitar ToUpper repetido
        Public Property DescripcionUpper As String

        ' Flag pre-calculado: es factura
        Public Property EsFactura As Boolean

        ' Flag pre-calculado: es boleta
        Public Property EsBoleta As Boolean

        ' Prefijo de documento (F o B) para mostrar en ComboBox de serie
        Public Property Prefijo As Char

        ''' <summary>
        ''' A ComboBox with no DisplayMember shows items through ToString, so returning Descripcion
        ''' makes the list show the readable name instead of the class name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Descripcion
        End Function
    End Class

    ' Clase interna para almacenar información de proveedores
    Private Class ProveedorCache
        Public Property Id As Integer
        Public Property Codigo As String
        Public Property Nombre As String

        ''' <summary>
        ''' As with the document-type cache, ToString lets a ComboBox filled with these objects
        ''' display the provider name directly.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Nombre
        End Function
    End Class

    ' Modelo pequeño para documentos obtenidos del SIRE
    Private Class SireDocumentoInfo
        ''' <summary>
        ''' Every property starts as an empty string or zero, so a new instance never has Nothing
        ''' strings even when a lookup fills only some fields.
        ''' </summary>
        Public Property RazonSocial As String = String.Empty
        Public Property RucProveedor As String = String.Empty
        Public Property TipoCp As String = String.Empty
        Public Property MontoTotal As Decimal = 0D
        Public Property FechaEmision As String = String.Empty
    End Class

#Region "Botones"
    ''' <summary>
    ''' Builds, shows and disposes a modal dialog entirely in code. Guardar validates the amount,
    ''' compares it in cents against the source balance, and asks for confirmation. It then writes
    ''' the movements; the balance lambdas re-query the database on each call, so the numbers always
    ''' reflect the current rows.
    ''' </summary>
    Private Sub MostrarDialogoAsignacion()

        ' The form and its controls exist only for this call; it is shown with ShowDialog and
        ' disposed once it returns.
        Dim frmAsig As New System.Windows.Forms.Form() With {
            .Text = "Nueva Asignación",
            .Size = New Size(440, 350),
            .FormBorderStyle = FormBorderStyle.FixedDialog,
            .StartPosition = FormStartPosition.CenterParent,
            .Font = New Font("Segoe UI", 9)
        }

        ' Controles
        Dim lblFecha As New Label() With {.Text = "Fecha:", .Location = New Point(10, 12), .Size = New Size(95, 20), .TextAlign = ContentAlignment.MiddleRight}
        Dim dtpFecha As New DateTimePicker() With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm", .Location = New Point(110, 10), .Size = New Size(210, 22)}

        Dim lblMonto As New Label() With {.Text = "Monto:", .Location = New Point(10, 42), .Size = New Size(95, 20), .TextAlign = ContentAlignment.MiddleRight}
        Dim txtMonto As New TextBox() With {.Location = New Point(110, 40), .Size = New Size(130, 22)}

        Dim lblTipo As New Label() With {.Text = "Tipo:", .Location = New Point(10, 72), .Size = New Size(95, 20), .TextAlign = ContentAlignment.MiddleRight}
        Dim cmbTipo As New ComboBox() With {.Location = New Point(110, 70), .Size = New Size(160, 22), .DropDownStyle = ComboBoxStyle.DropDownList}
        cmbTipo.Items.AddRange(New Object() {"Asignación", "Incremento"})
        cmbTipo.SelectedIndex = 0

        Dim lblDesc As New Label() With {.Text = "Descripción:", .Location = New Point(10, 102), .Size = New Size(95, 20), .TextAlign = ContentAlignment.MiddleRight}
        Dim txtDesc As New TextBox() With {.Location = New Point(110, 100), .Size = New Size(295, 22)}

        ' Origen: selector de caja-chica fuente
        Dim lblOrigen As New Label() With {.Text = "Origen:", .Location = New Point(10, 132), .Size = New Size(95, 20), .TextAlign = ContentAlignment.MiddleRight}
        ' Source selector bound to a DataTable whose value column is the cash-box header id; the
        ' extra external row uses id 0, which the rest of the dialog treats as "no source box".
        Dim cmbOrigen As New ComboBox() With {.Location = New Point(110, 130), .Size = New Size(295, 22), .DropDownStyle = ComboBoxStyle.DropDownList}
        Dim dtOrigen As New DataTable()
        dtOrigen.Columns.Add("id_cajah", GetType(Integer))
        dtOrigen.Columns.Add("serie", GetType(Integer))
        dtOrigen.Columns.Add("texto", GetType(String))
        Dim defaultIdx As Integer = -1
        Try
            ' Each open box becomes one row. When the active session box appears in the list,
            ' defaultIdx records its position, which is Rows.Count - 1 because the row was just
            ' added.
            For Each drador As DataRow In CajaChicaOrigen.CajasAbiertas().Rows
                Dim idCajah As Integer = SafeInteger(drador("id"))
                Dim serieC As Integer = SafeInteger(drador("serie"))
                ' Texto del combo: "Efectivo de caja nro N — Usuario (dd/MM)"
                Dim fechaTxt As String = If(IsDBNull(drador("Fecha")), "", Format(Convert.ToDateTime(drador("Fecha")), "dd/MM"))
                ' Example text for box series 3 opened by user "ana" on 5 March: "Efectivo de caja
                ' nro 3 — ana (05/03)"; a null date leaves the parentheses empty.
                dtOrigen.Rows.Add(idCajah, serieC, $"Efectivo de caja nro {serieC} — {Convert.ToString(drador("Usuario"))} ({fechaTxt})")
                If Conexion.IdCajaActiva > 0 AndAlso idCajah = Conexion.IdCajaActiva Then defaultIdx = dtOrigen.Rows.Count - 1
            Next
        Catch ex As Exception
            ' If listing fails, the error is logged and the dialog still opens with whatever rows
            ' were added, plus the external option below.
            EventLogHelper.LogError("CajaChica: no se pudieron listar cajas abiertas", ex, Nothing)
        End Try
        ' Without a match for the active box, the first open box is preselected; the external row
        ' is added afterwards, so it never takes index 0 while real boxes exist.
        If defaultIdx < 0 AndAlso dtOrigen.Rows.Count > 0 Then defaultIdx = 0
        ' Origen externo siempre disponible (efectivo fuera del sistema / banco)
        dtOrigen.Rows.Add(0, 0, "Otro origen (banco / externo)")
        ' With no open boxes the table holds only the external row, so Rows.Count - 1 = 0 selects
        ' it.
        If defaultIdx < 0 Then defaultIdx = dtOrigen.Rows.Count - 1 ' sin cajas abiertas: preseleccionar el externo
        cmbOrigen.DisplayMember = "texto"
        cmbOrigen.ValueMember = "id_cajah"
        ' DisplayMember and ValueMember are set before DataSource, so SelectedValue returns the
        ' id_cajah integer as soon as binding completes.
        cmbOrigen.DataSource = dtOrigen

        ' Etiqueta de saldo disponible
        Dim lblSaldoInfo As New Label() With {
            .Text = "",
            .Location = New Point(110, 155),
            .Size = New Size(295, 20),
            .ForeColor = Color.FromArgb(52, 73, 94)
        }

        ' Checkbox para incluir saldo de cajas cerradas
        Dim chkIncluirCerradas As New CheckBox() With {
            .Text = "Considerar saldo de cajas cerradas del gestor",
            .Location = New Point(110, 180),
            .Size = New Size(300, 20),
            .Checked = True
        }

        ' Etiqueta del saldo considerando cajas cerradas
        Dim lblConCerradas As New Label() With {
            .Text = "Saldo pendiente: S/ 0.00",
            .Location = New Point(110, 205),
            .Size = New Size(295, 20),
            .ForeColor = Color.FromArgb(52, 73, 94),
            .Font = New Font("Segoe UI", 9, FontStyle.Bold)
        }

        ' Guardar and Cancelar are placed at the bottom; the checkbox and two balance labels sit
        ' between the source combo and the buttons.
        Dim btnGuardar As New Button() With {
            .Text = "Guardar",
            .Location = New Point(245, 255),
            .Size = New Size(80, 28),
            .BackColor = Color.FromArgb(40, 167, 69),
            .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat
        }
        Dim btnCancelar As New Button() With {
            .Text = "Cancelar",
            .Location = New Point(330, 255),
            .Size = New Size(80, 28)
        }

        btnGuardar.FlatAppearance.BorderSize = 0
        btnCancelar.FlatAppearance.BorderSize = 0

        ' Every control is added directly to the form, so all of them are released when frmAsig is
        ' disposed at the end.
        frmAsig.Controls.AddRange(New Control() {lblFecha, dtpFecha, lblMonto, txtMonto, lblTipo, cmbTipo, lblDesc, txtDesc, lblOrigen, cmbOrigen, lblSaldoInfo, chkIncluirCerradas, lblConCerradas, btnGuardar, btnCancelar})

        ' Funcion para calcular saldo disponible
        Dim calcularSaldo As Func(Of Tuple(Of Integer, Integer)) = Function() As Tuple(Of Integer, Integer)
                                                                       ' 0 when nothing is selected or the external row is
                                                                       ' chosen; with id 0 the queries below match no
                                                                       ' header and the base balance is 0.
                                                                       Dim idSeleccionado As Integer = If(cmbOrigen.SelectedValue IsNot Nothing, Convert.ToInt32(cmbOrigen.SelectedValue), 0)

                                                                       ' Calcular totales de la caja seleccionada
                                                                       Dim totalIngreso As Double = SafeDouble(BDTools.FunctionSelect("SELECT IFNULL(SUM(importe),0) FROM tbl_c_chica WHERE idcajah=" & idSeleccionado & " AND tipo='G'"))
                                                                       ' Balance in cents is G income minus E expense minus
                                                                       ' delivered amounts. Example: G 50000, E 20000,
                                                                       ' entregado 5000 gives 25000, displayed as 250.00
                                                                       ' after dividing by 100.
                                                                       Dim totalSalida As Double = SafeDouble(BDTools.FunctionSelect("SELECT IFNULL(SUM(importe),0) FROM tbl_c_chica WHERE idcajah=" & idSeleccionado & " AND tipo='E'"))
                                                                       Dim entregadoHoy As Double = SafeDouble(BDTools.FunctionSelect("SELECT IFNULL(SUM(entregado),0) FROM tbl_c_chica WHERE idcajah=" & idSeleccionado & " AND entregado>0"))
                                                                       Dim saldo As Double = totalIngreso - totalSalida - entregadoHoy

                                                                       ' Closed boxes are added only when the checkbox is
                                                                       ' ticked and a real box is selected; the external
                                                                       ' origin never pulls in closed balances.
                                                                       If chkIncluirCerradas.Checked AndAlso idSeleccionado > 0 Then
                                                                           ' Obtener serie de la caja
                                                                           Dim serie As Integer = SafeInteger(BDTools.FunctionSelect("SELECT serie FROM tbl_c_chica_h WHERE id=" & idSeleccionado))

                                                                           ' Cajas cerradas del mismo gestor, de la misma serie
                                                                           Dim cajasCerradas As DataTable = BDTools.CargaDT("SELECT id FROM tbl_c_chica_h WHERE serie=" & serie & " AND estado='C' AND usuario='" & MySqlHelper.EscapeString(Conexion.Usuario) & "' ORDER BY fecha ASC")

                                                                           ' Closed boxes are those with the same series as the
                                                                           ' selected box, estado 'C', and the current user.
                                                                           ' Each one's balance uses the same three sums as
                                                                           ' above, and only positive results are added, so a
                                                                           ' closed box with a deficit never lowers the total.
                                                                           If cajasCerradas IsNot Nothing Then
                                                                               For Each rowC As DataRow In cajasCerradas.Rows
                                                                                   Dim idCerrada As Integer = SafeInteger(rowC("id"))

                                                                                   ' Calcular saldo de caja cerrada
                                                                                   Dim ingCerrada As Double = SafeDouble(BDTools.FunctionSelect("SELECT IFNULL(SUM(importe),0) FROM tbl_c_chica WHERE idcajah=" & idCerrada & " AND tipo='G'"))
                                                                                   Dim salCerrada As Double = SafeDouble(BDTools.FunctionSelect("SELECT IFNULL(SUM(importe),0) FROM tbl_c_chica WHERE idcajah=" & idCerrada & " AND tipo='E'"))
                                                                                   Dim entCerrada As Double = SafeDouble(BDTools.FunctionSelect("SELECT IFNULL(SUM(entregado),0) FROM tbl_c_chica WHERE idcajah=" & idCerrada & " AND entregado>0"))

                                                                                   ' Saldo de la caja cerrada
                                                                                   Dim saldoCerrada As Double = ingCerrada - salCerrada - entCerrada

                                                                                   ' Sumar el saldo si es positivo
                                                                                   If saldoCerrada > 0 Then
                                                                                       ' Example: open box balance 25000 plus closed boxes
                                                                                       ' at 8000 and -3000 gives 33000; the negative one is
                                                                                       ' skipped.
                                                                                       saldo += saldoCerrada
                                                                                   End If
                                                                               Next
                                                                           End If
                                                                       End If

                                                                       ' Returns (source id, balance in cents); the Double
                                                                       ' balance is converted to Integer when the tuple is
                                                                       ' built.
                                                                       Return New Tuple(Of Integer, Integer)(idSeleccionado, saldo)
                                                                   End Function

        ' Actualizar label de saldo disponible con estilo
        Dim actualizarSaldoInfo As Action = Sub()
                                                ' Recomputes the balance and forces the checkbox
                                                ' back to checked. The checkbox handler is attached
                                                ' only after the first call, so the initial run
                                                ' never refreshes lblConCerradas, which keeps its
                                                ' "0.00" text until the checkbox is toggled.
                                                Dim resultado As Tuple(Of Integer, Integer) = calcularSaldo()

                                                ' Resetear checkbox
                                                chkIncluirCerradas.Checked = True

                                                ' Mostrar información inicial con el total
                                                lblSaldoInfo.Text = "Saldo disponible: S/ " & (resultado.Item2 / 100).ToString("C2")
                                            End Sub

        ' Actualizar label cuando cambia el combo de origen
        AddHandler cmbOrigen.SelectedIndexChanged, Sub() actualizarSaldoInfo()

        ' Preseleccionar la caja activa si existe
        If cmbOrigen.Items.Count > 0 Then
            ' Guards against an index outside the bound rows. Changing SelectedIndex here raises
            ' SelectedIndexChanged, which already refreshes the balance label through the handler
            ' attached above.
            If defaultIdx >= 0 AndAlso defaultIdx < cmbOrigen.Items.Count Then
                cmbOrigen.SelectedIndex = defaultIdx
            Else
                cmbOrigen.SelectedIndex = 0
            End If
        End If

        ' Ejecutar cálculo inicial
        actualizarSaldoInfo()

        ' Actualizar label cuando cambia el checkbox
        Dim actualizarSaldoInfoWithCerradas As Action = Sub()
                                                            ' Shows the combined balance only when the checkbox
                                                            ' is ticked and a real box is selected; otherwise
                                                            ' the extra label is hidden.
                                                            Dim resultado As Tuple(Of Integer, Integer) = calcularSaldo()

                                                            If chkIncluirCerradas.Checked AndAlso resultado.Item1 > 0 Then
                                                                ' Mostrar información incluyendo cajas cerradas
                                                                lblConCerradas.Visible = True
                                                                lblConCerradas.Text = "Saldo pendiente: S/ " & (resultado.Item2 / 100).ToString("C2")
                                                            Else
                                                                ' Ocultar información adicional
                                                                lblConCerradas.Visible = False
                                                            End If
                                                        End Sub
        ' Attached after the initial calculation, so only user toggles (or the reset in
        ' actualizarSaldoInfo when the box was unchecked) update lblConCerradas.
        AddHandler chkIncluirCerradas.CheckedChanged, Sub() actualizarSaldoInfoWithCerradas()

        ' Focus goes to the amount once the dialog is visible; calling Focus before Shown would
        ' have no visible effect.
        AddHandler frmAsig.Shown, Sub()
                                      txtMonto.Focus()
                                      txtMonto.SelectAll()
                                  End Sub
        AddHandler btnCancelar.Click, Sub()
                                          frmAsig.Close()
                                      End Sub

        ' Save sequence: numeric check, fresh balance, insufficient-balance warning, final
        ' confirmation, then database writes. Each Return before the Try leaves the dialog open so
        ' the user can correct the input.
        AddHandler btnGuardar.Click, Sub()
                                         Dim montoTxt As String = txtMonto.Text.Trim()
                                         If Not IsNumeric(montoTxt) Then
                                             MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingrese un monto válido.", MessageBoxEffects.MessageType.Error)
                                             Return
                                         End If

                                         ' Verificar si se necesita confirmación de saldo insuficiente
                                         Dim resultadoConfirmacion As Tuple(Of Integer, Integer) = calcularSaldo()
                                         Dim idSeleccionado As Integer = resultadoConfirmacion.Item1
                                         Dim totalDisponible As Integer = resultadoConfirmacion.Item2

                                         ' Amount converted to cents and truncated toward zero,
                                         ' e.g. "12.345" gives 1234.5, then 1234.
                                         Dim montoRequerido As Integer = Fix(CDec(montoTxt) * 100)
                                         ' Both sides are in cents. Exceeding the balance does not
                                         ' block the save: the user may continue by answering Yes,
                                         ' and any other answer cancels.
                                         If montoRequerido > totalDisponible Then
                                             Dim resp As DialogResult = MessageBoxEffects.ShowMessageToolsTripWithResponse(Main.LblMensaje, "El monto del envío (S/ " & (montoRequerido / 100).ToString("C2") & ") es mayor al saldo " & "disponible en las cajas seleccionadas. " & vbCrLf & vbCrLf & "¿Desea continuar de todos modos?", MessageBoxEffects.MessageType.Warning)

                                             If resp <> DialogResult.Yes Then
                                                 Return
                                             End If
                                         End If

                                         ' Confirmar antes de registrar
                                         Dim idOriginLabel As String = If(idSeleccionado > 0, "Caja #" & idSeleccionado.ToString(), "origen externo")
                                         ' Second confirmation, always shown; the label names the
                                         ' source box id, or "origen externo" when id is 0.
                                         Dim respConfirm As DialogResult = MessageBoxEffects.ShowMessageToolsTripWithResponse(Main.LblMensaje, "¿Confirma asignar S/ " & CDbl(montoTxt).ToString("C2") & " desde " & idOriginLabel & "? Esta accion se registra en las cajas. " & "NO se podra deshacer desde esta ventana.", MessageBoxEffects.MessageType.Warning)

                                         If respConfirm <> DialogResult.Yes Then
                                             Return
                                         End If

                                         Try
                                             ' The dialog is closed before any database work, so
                                             ' errors from here on are reported through the main
                                             ' form's message label, not the dialog.
                                             Dim centavos As Integer = Fix(CDec(montoTxt) * 100)
                                             frmAsig.Close()

                                             If cmbTipo.Text = "Asignación" Then
                                                 ' The destination is the box number shown on the
                                                 ' main form; empty text becomes 0 and is rejected
                                                 ' just below.
                                                 Dim idCaja As Integer = If(Main.LblNumero_cchicah.Text.Trim.Length = 0, 0, Integer.Parse(Main.LblNumero_cchicah.Text))

                                                 If idCaja < 1 Then
                                                     MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error: No hay caja de gastos abierta.", MessageBoxEffects.MessageType.Error)
                                                     Return
                                                 End If

                                                 ' The concept names the source box. The income ("G")
                                                 ' is written to the active box with both idDocumento
                                                 ' and idAsignacion set to the source id, so it can
                                                 ' be traced back to where the money came from.
                                                 Dim desc As String = If(txtDesc.Text.Trim().Length > 0, "Asignación desde caja #" & idSeleccionado.ToString() & ": " & txtDesc.Text.Trim(), "Asignación desde caja #" & idSeleccionado.ToString())
                                                 ' idDocumento e idAsignacion apuntan a la caja chica fuente seleccionada
                                                 BDTools.TransaccionCajas(idCaja, tipo:="G", concepto:=desc, codigoC:="201", importe:=centavos, serie:="000-00000000", idDocumento:=idSeleccionado, idAsignacion:=idSeleccionado)

                                                 ' Serie para la nueva cabecera de tbl_c_chica_h
                                                 Dim serieCajah As Integer = BDTools.SiguienteNumero(0, "G", Now.Date)
                                                 ' A new header row is created with the next series
                                                 ' number for type "G" on today's date; the user name
                                                 ' is escaped because it is concatenated into the
                                                 ' SQL.
                                                 Dim sqlInsertA As String = "INSERT INTO tbl_c_chica_h (serie,fecha,usuario) VALUES(" & serieCajah & ",NOW(),'" & MySqlHelper.EscapeString(Conexion.Usuario) & "')"
                                                 ' The new header id becomes the destination
                                                 ' reference for the source box's expense below.
                                                 Dim idCajaGasto As Integer = BDTools.InsertarYObtenerId(sqlInsertA)

                                                 ' Comprobante 1: Egreso de la caja fuente
                                                 If idSeleccionado > 0 Then
                                                     ' The expense ("E") for the same cents is written
                                                     ' only when a real source box was chosen; an
                                                     ' external origin records just the income side.
                                                     BDTools.TransaccionCajas(idSeleccionado, 0, "E", "Asignación hacia caja #" & idCajaGasto.ToString(), "201", CStr(centavos), serieCajah.ToString(), idDocumento:=idCajaGasto)
                                                 End If

                                                 MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Asignación registrada correctamente.")

                                                 ' Actualizar saldos de ambas cajas de la asignación
                                                 CajaHhelper.ActualizarSaldoEnTiempoReal(idCaja)
                                                 ' Both boxes touched by the allocation have their
                                                 ' stored balance refreshed after the writes.
                                                 CajaHhelper.ActualizarSaldoEnTiempoReal(idCajaGasto)
                                             Else
                                                 ' Incremento
                                                 MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Incremento registrado correctamente.")
                                             End If
                                         Catch ex As Exception
                                             ' Any failure in the writes is shown with its
                                             ' message; movements already written before the
                                             ' failure are not reversed here.
                                             MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al registrar: " & ex.Message, MessageBoxEffects.MessageType.Error)
                                         End Try
                                     End Sub

        ' ShowDialog blocks until the dialog closes, whether by Cancelar, Guardar or the window
        ' button.
        frmAsig.ShowDialog(Me)
        ' References to the fonts created for the dialog are taken before disposing the form, so
        ' they can be released explicitly afterwards.
        Dim fuenteNegrita As Font = lblConCerradas.Font
        Dim fuenteDialogo As Font = frmAsig.Font
        frmAsig.Dispose()
        fuenteNegrita.Dispose()
        fuenteDialogo.Dispose()
    End Sub

    ''' <summary>
    ''' Both print buttons go through the same dialog, which enforces the saved-header check.
    ''' </summary>
    Private Sub btnimprimir_Click(sender As System.Object, e As EventArgs) Handles btnimprimir.Click
        MostrarDialogoImpresion()
    End Sub

    Private Sub btnExcel_Click(sender As System.Object, e As EventArgs) Handles btnExcel.Click

        Try
            ' A numeric LblNumero is the signal that the header has been saved and has an id to
            ' export.
            If String.IsNullOrEmpty(LblNumero.Text) OrElse Not IsNumeric(LblNumero.Text) Then
                MessageBox.Show("Guarde la caja antes de exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The workbook is generated for that id and opened with the spreadsheet application;
            ' any error is logged and shown.
            Dim filePath As String = ExcelCajaChicaA4.ExcelCajaChicaA4Gen(CInt(LblNumero.Text))
            ExcelXmlExporter.OpenWithSpreadsheetApp(filePath)

        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al exportar Excel", ex, Nothing)
            MessageBox.Show("Error al exportar a Excel: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The header is saved first if needed; when AsegurarCabeceraGuardada returns False, no
    ''' allocation is started.
    ''' </summary>
    Private Sub btnAsignacion_Click(sender As System.Object, e As EventArgs) Handles btnAsignacion.Click
        If Not AsegurarCabeceraGuardada() Then Exit Sub
        cmdNuevaAsignacion_Click(sender, e)
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        MostrarDialogoImpresion()
    End Sub

    ''' <summary>
    ''' Opens the viewing dialog for the saved box id, docked into this form's DockPanel.
    ''' </summary>
    Private Sub MostrarDialogoImpresion()
        If String.IsNullOrEmpty(LblNumero.Text) OrElse Not IsNumeric(LblNumero.Text) Then
            MessageBox.Show("Guarde la caja antes de imprimir.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim idCajaChica As Integer = CInt(LblNumero.Text)
        CajaChicaPdfDialogo.MostrarDialogoVisualizacion(Me, idCajaChica, Me.DockPanel)
    End Sub


    ''' <summary>
    ''' Generates the 80 mm ticket as a PDF for the saved id and shows it in the docked PDF viewer.
    ''' </summary>
    Private Sub MostrarTicketPdf80()
        Try
            If String.IsNullOrEmpty(LblNumero.Text) OrElse Not IsNumeric(LblNumero.Text) Then
                MessageBox.Show("No hay datos para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim idCaja As Integer = CInt(LblNumero.Text)
            Dim pdfPath As String = PdfCajaChicaTicket80.PdfCajaChicaTicket80Gen(idCaja)
            FormReportPDFViewer.MostrarPDF(pdfPath, "Caja Chica 80mm — N° " & LblNumero.Text, Me.DockPanel)
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al generar ticket PDF 80mm", ex, Nothing)
            MessageBox.Show("Error al generar el ticket PDF: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Printer resolution order: the printer configured for td '03' on this terminal series and
    ''' machine name, then the system default printer, then an empty string if even that lookup
    ''' fails.
    ''' </summary>
    Private Function ResolverImpresoraTicket() As String
        Try
            Dim dsHW As DataSet = BDTools.CargaDS("SELECT IMPRESORA FROM tbl_imprinters WHERE td='03' AND serie=" & Conexion.Lblterminal & " AND terminal='" & MySqlHelper.EscapeString(My.Computer.Name) & "'")
            ' A printer is accepted only when the query returned at least one row and the trimmed
            ' name is not empty.
            If dsHW IsNot Nothing AndAlso dsHW.Tables.Count > 0 AndAlso Not dsHW.Tables(0).Rows.Count < 1 Then
                Dim imp As String = dsHW.Tables(0).Rows(0)(0).ToString().Trim
                dsHW.Dispose()
                If imp.Length > 0 Then Return imp
            End If
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al resolver impresora de ticket", ex, Nothing)
        End Try

        Try
            ' A new PrintDocument starts with the default printer, so its name serves as the
            ' fallback.
            Using Doc As New PrintDocument
                Return Doc.PrinterSettings.PrinterName
            End Using
        Catch
            Return ""
        End Try
    End Function

    ' Imprimir liquidación de caja chica directamente en papel (sin PDF)
    Private Sub ImprimirTicketEscPos()
        ' The configured ticket printer is preselected in the print dialog, but the user's final
        ' choice in the dialog is the one used.
        Try
            Dim printerName As String = ""
            Using p As New PrintDialog
                p.PrinterSettings = New System.Drawing.Printing.PrinterSettings
                Dim impresora As String = ResolverImpresoraTicket()
                If Not String.IsNullOrWhiteSpace(impresora) Then
                    ' Any error while assigning the resolved name is ignored, so the dialog still
                    ' opens with its default printer.
                    Try
                        p.PrinterSettings.PrinterName = impresora
                    Catch
                    End Try
                End If
                p.AllowSomePages = False
                p.AllowSelection = False
                p.AllowCurrentPage = False
                p.UseEXDialog = True
                ' Page range, selection and current-page options are disabled because the whole
                ' liquidation is always printed; Cancel ends without printing.
                If p.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Exit Sub
                printerName = p.PrinterSettings.PrinterName
            End Using
            ' An empty printer name after the dialog stops the print with a warning.
            If String.IsNullOrWhiteSpace(printerName) Then
                MessageBox.Show("No se seleccionó ninguna impresora.", "Impresión", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim esc As New EscPosCajaChica(printerName, 42)
            esc.ImprimirLiquidacion(CInt(LblNumero.Text), 1)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ticket enviado a " & printerName & ".", MessageBoxEffects.MessageType.Success)
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al imprimir ticket ESC/POS", ex, Nothing)
            MessageBox.Show("Error al imprimir el ticket: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the 80 mm ticket, but generates an A4 PDF for the saved box id.
    ''' </summary>
    Private Sub ImprimirPdfA4()
        Try
            If String.IsNullOrEmpty(LblNumero.Text) OrElse Not IsNumeric(LblNumero.Text) Then
                MessageBox.Show("No hay datos para imprimir", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim idCaja As Integer = CInt(LblNumero.Text)
            Dim pdfPath As String = PdfCajaChicaA4.PdfCajaChicaA4Gen(idCaja)
            FormReportPDFViewer.MostrarPDF(pdfPath, "Caja Chica A4 — N° " & LblNumero.Text, Me.DockPanel)
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al generar PDF A4", ex, Nothing)
            MessageBox.Show("Error al generar el PDF A4: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Eventos de TxtEntregado"

    ''' <summary>
    ''' SoloNumeros filters the keys typed into the delivered-amount box.
    ''' </summary>
    Private Sub TxtEntregado_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtEntregado.KeyPress
        Call SoloNumeros(TxtEntregado, sender, e)
    End Sub

    ''' <summary>
    ''' Each text change recalculates the totals, so the displayed totals follow the delivered
    ''' amount as it is typed.
    ''' </summary>
    Private Sub TxtEntregado_TextChanged(sender As Object, e As EventArgs) Handles TxtEntregado.TextChanged
        CalcularTotalesEnTiempoReal()
    End Sub

#End Region

#Region "Eventos del formulario"
    ''' <summary>
    ''' Closing autosaves only when a saved header number exists. If Guardar throws, the user
    ''' chooses: No cancels the close, and Yes closes and loses unsaved changes.
    ''' </summary>
    Private Sub CajaChica_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not String.IsNullOrWhiteSpace(LblNumero.Text) AndAlso IsNumeric(LblNumero.Text) Then
            Try
                Guardar()
            Catch ex As Exception
                Dim result As DialogResult = MessageBox.Show("No se pudo guardar automáticamente al cerrar: " & ex.Message & vbCrLf & vbCrLf & "¿Desea cerrar de todas formas? (los cambios no guardados se perderán)", "Error al autoguardar", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                If result = DialogResult.No Then
                    e.Cancel = True
                End If
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The ?. operator skips fonts that were never created; the base Dispose runs after them.
    ''' </summary>
    Private Sub CajaChica_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        _fontItalic?.Dispose()
        _fontBold?.Dispose()
        MyBase.Dispose()
    End Sub

#End Region

#Region "Método para abrir el formulario de agregar proveedor"
    ''' <summary>
    ''' After a provider is saved, the provider list is reloaded first, so the new name exists
    ''' before it is written into the current grid row together with its id.
    ''' </summary>
    Private Sub btnAgregarProveedor_Click(sender As Object, e As EventArgs) Handles btnAgregarProveedor.Click
        Try
            Using frm As New frmEditarProveedor()
                If frm.ShowDialog() = DialogResult.OK Then
                    ' Refrescar lista de proveedores para que quede disponible en el combo
                    CargarProveedores()

                    Dim nuevoNombre As String = frm.NombreProveedorGuardado
                    If Not String.IsNullOrWhiteSpace(nuevoNombre) Then
                        ' Without a grid or current row, or on the new-row placeholder, the
                        ' provider is only added to the list and no cell is changed.
                        Dim row = If(MGrid IsNot Nothing, MGrid.CurrentRow, Nothing)
                        If row IsNot Nothing AndAlso Not row.IsNewRow Then
                            EstablecerValorCelda(row.Index, COL_PROVEEDOR, nuevoNombre)

                            ' Obtener y establecer ID de proveedor para no recalcular después
                            Dim idProveedor As Integer = ObtenerIdProveedor(nuevoNombre)
                            EstablecerValorCelda(row.Index, COL_ID_PROVEEDOR, idProveedor)
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error al agregar proveedor desde Caja Chica", ex, Nothing)
            MessageBox.Show("Error al abrir Agregar Proveedor:" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Detalle:" & vbCrLf & ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Método de selección de moneda de Compras"
    ' Devuelve el código de moneda según el texto seleccionado en el ComboBox.
    Private Function CodigoMonedaCompras() As String
        ' Maps the selected currency text to a code by substring on the upper-cased text. Checks
        ' run in order, so any text containing "SOL" returns PEN before the dollar checks. For
        ' example, "DÓLARES" gives USD, and text with no match or no selection gives an empty
        ' string.
        Dim nombre As String = ""
        If dtmoneda.SelectedItem IsNot Nothing Then
            nombre = dtmoneda.GetItemText(dtmoneda.SelectedItem).ToUpper()
        End If
        If nombre.Contains("SOL") Then Return "PEN"
        If nombre.Contains("DOLAR") OrElse nombre.Contains("DÓLAR") OrElse nombre.Contains("USD") Then Return "USD"
        If nombre.Contains("EUR") Then Return "EUR"
        Return ""
    End Function

#End Region

#Region "Pagar Documento"
    ''' <summary>
    ''' The flow pays a purchase: require a currency, let the user pick a document in that currency,
    ''' and read its type and series. It then fills an empty grid row, tags the row with the
    ''' purchase id, warns about possible double registration, and revalidates the row.
    ''' </summary>
    Private Sub btnPagarDocumento_Click(sender As Object, e As EventArgs) Handles btnPagarDocumento.Click
        ' 1. Validar que la moneda ya esté seleccionada
        Dim monedaCD As String = CodigoMonedaCompras()
        If String.IsNullOrEmpty(monedaCD) Then
            dtmoneda.Focus()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione la moneda de la caja antes de pagar documentos.", MessageBoxEffects.MessageType.Warning)
            Return
        End If

        ' 2. Abrir diálogo filtrando por esa moneda
        Using dlg As New frmPagarDocumento()
            dlg.MonedaFiltro = monedaCD
            If dlg.ShowDialog() <> DialogResult.OK Then Return

            ' 3. Obtener tipo_doc y serie-número desde tbl_compras_cabecera
            Dim tipoDocSel As String = ""
            Dim numeroDocSel As String = dlg.DocumentoSeleccionado
            Try
                ' Parameterized lookup by the chosen purchase id. If it fails or finds nothing,
                ' the type stays empty and the number shown by the dialog is kept.
                Dim dtDoc As DataTable = DatabaseHelper.ExecuteQuery("SELECT tipo_doc, serie, numero FROM tbl_compras_cabecera WHERE id=@id",
                    New MySqlParameter() {MySqlParameterHelper.CreateParameter("@id", dlg.IdCompraSeleccionado, Nothing)})
                If dtDoc IsNot Nothing AndAlso dtDoc.Rows.Count > 0 Then
                    tipoDocSel = dtDoc.Rows(0)("tipo_doc").ToString().Trim()
                    Dim serieD As String = dtDoc.Rows(0)("serie").ToString().Trim()
                    Dim numeroD As String = dtDoc.Rows(0)("numero").ToString().Trim()
                    ' Series and number are joined only when a series exists, e.g. "F001" and
                    ' "123" give "F001-123".
                    If serieD.Length > 0 Then numeroDocSel = serieD & "-" & numeroD
                End If
            Catch ex As Exception
                EventLogHelper.LogError("CajaChica: error al leer tipo de documento de compra", ex, Nothing)
            End Try

            ' 4. Encontrar una fila vacía existente o crear nueva
            Dim rowIdx As Integer = -1
            ' The current row is reused only when its provider and document cells are both blank.
            ' Otherwise the first row EsFilaVacia reports as empty is used, and a new row is added
            ' as the last resort.
            If MGrid.CurrentRow IsNot Nothing AndAlso Not MGrid.CurrentRow.IsNewRow Then
                If String.IsNullOrWhiteSpace(ObtenerValorCelda(MGrid.CurrentRow.Index, COL_PROVEEDOR)) AndAlso
                   String.IsNullOrWhiteSpace(ObtenerValorCelda(MGrid.CurrentRow.Index, COL_DOCUMENTO)) Then
                    rowIdx = MGrid.CurrentRow.Index
                End If
            End If
            If rowIdx < 0 Then
                For Each r As DataGridViewRow In MGrid.Rows
                    If Not r.IsNewRow AndAlso EsFilaVacia(r.Index) Then
                        rowIdx = r.Index
                        Exit For
                    End If
                Next
            End If
            ' Rows.Add returns the index of the new row.
            If rowIdx < 0 Then rowIdx = MGrid.Rows.Add()

            ' 5. Llenar fila: la columna 1 muestra la descripción del tipo de documento y la 2 guarda su código
            Dim nombreTipoDocSel As String = ObtenerDescripcionTipoDocumento(tipoDocSel)
            ' Type cells are written only when a type was read. The visible cell falls back to the
            ' raw code when no description is found.
            If Not String.IsNullOrEmpty(tipoDocSel) Then
                EstablecerValorCelda(rowIdx, COL_TIPODOC, If(String.IsNullOrEmpty(nombreTipoDocSel), tipoDocSel, nombreTipoDocSel))
                EstablecerValorCelda(rowIdx, COL_ID_TIPODOC, tipoDocSel)
            End If
            EstablecerValorCelda(rowIdx, COL_DOCUMENTO, numeroDocSel)
            EstablecerValorCelda(rowIdx, COL_PROVEEDOR, dlg.NombreProveedorSeleccionado)
            EstablecerValorCelda(rowIdx, COL_ID_PROVEEDOR, ObtenerIdProveedor(dlg.NombreProveedorSeleccionado))
            ' The balance is formatted with thousands separators and two decimals, e.g. 1234.5
            ' gives "1,234.50".
            EstablecerValorCelda(rowIdx, COL_MONTO, Format(dlg.MontoSaldoSeleccionado, "##,##0.00"))
            EstablecerValorCelda(rowIdx, COL_DESCRIPCION, "Pago doc. " & numeroDocSel)

            ' 6. Vincular fila con el ID de compra que se salda (para actualizar estado tras guardar)
            If MGrid.Rows(rowIdx).Tag Is Nothing Then
                ' The Tag dictionary is created only when missing, so other keys already stored on
                ' the row are kept while id_compra is set.
                MGrid.Rows(rowIdx).Tag = New Dictionary(Of String, Object)()
            End If
            DirectCast(MGrid.Rows(rowIdx).Tag, Dictionary(Of String, Object))("id_compra") = dlg.IdCompraSeleccionado

            ' 7. Advertir si la compra ya fue registrada como gasto
            Dim warnArg As String = OCIntegridadHelper.CompraYaEsGastoOC(dlg.IdCompraSeleccionado)
            ' A non-empty message means the purchase was already registered as an expense; it only
            ' warns and does not undo the filled row.
            If warnArg.Length > 0 Then
                MessageBox.Show("⚠ " & warnArg & vbCrLf & vbCrLf &
                    "Verifique que no esté pagando dos veces el mismo gasto.",
                    "Posible doble registro", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ' The row is validated and the totals recalculated after all cells are set, then focus
            ' moves to the description so the user can edit it.
            ValidarLineaCompleta(rowIdx)
            CalcularTotalesEnTiempoReal()
            If CeldaExiste(rowIdx, COL_DESCRIPCION) Then
                MGrid.CurrentCell = MGrid.Rows(rowIdx).Cells(COL_DESCRIPCION)
            End If
        End Using
    End Sub

#End Region
End Class
