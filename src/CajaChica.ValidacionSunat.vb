Imports RalraLio.JalraLia

Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Valida los comprobantes del grid contra la API oficial de SUNAT
    ''' (Consulta de Validez de Comprobantes de Pago) y muestra el resumen en primer plano.
    '''
    '''   * VERDE = aceptado en SUNAT.
    '''   * LILA  = anulado.
    '''   * ROJO  = no existe / fecha o monto no coinciden exacto.
    '''
    ''' SUNAT valida la FECHA DE EMISIÓN y el MONTO TOTAL con coincidencia exacta.
    ''' </summary>
    Private Async Sub btnValidarSunat_Click(sender As Object, e As EventArgs) Handles btnValidarSunat.Click
        ' The manual button validates every row with a serie-número, warns when there is none, and
        ' shows the results in a modal box.
        Await ValidarComprobantesSunatAsync(soloRojos:=False, mostrarResumen:=True, avisarSinObjetivos:=True, modal:=True)
    End Sub

    ''' <summary>
    ''' Núcleo de la validación contra SUNAT.  Recorre las filas del MGrid con numeración
    ''' serie-número y, si su color SIRE indica error (o soloRojos=False), consulta la API de la
    ''' Consulta de Validez de Comprobantes de Pago y pinta el rojo/verde/lila.
    ''' </summary>
    ''' <param name="soloRojos">True = sólo procesa filas ROJAS;
    ''' False = procesa todas las filas de numeración (botón "Validar SUNAT").</param>
    ''' <param name="mostrarResumen">True = al final muestra los resultados.</param>
    ''' <param name="avisarSinObjetivos">True = si no hay nada para validar, avisa al usuario.</param>
    ''' <param name="modal">True = el resumen de resultados (o el error) se muestra con
    ''' <c>MessageBox.Show</c> modal; False = usa la notificación en la barra de Tools.</param>
    Private Async Function ValidarComprobantesSunatAsync(soloRojos As Boolean, mostrarResumen As Boolean, avisarSinObjetivos As Boolean, Optional modal As Boolean = False) As Task
        ' The cursor is captured before the Try so the Finally can always restore it, even when
        ' the method exits early.
        Dim cursorPrevio As Cursor = Me.Cursor
        Try
            ' If the form or grid is gone, or the grid has no rows, the method returns without
            ' touching the cursor or the button.
            If Me.IsDisposed OrElse MGrid Is Nothing OrElse MGrid.IsDisposed OrElse MGrid.Rows.Count = 0 Then Exit Function

            ' --- Rojo exacto de las filas observadas.
            Dim rojoSire As Color = Color.FromArgb(253, 231, 231)

            ' --- Recolectar filas que califican como "objetivo" para validar ---
            Dim filasObjetivo As New List(Of Integer)

            For Each row As DataGridViewRow In MGrid.Rows
                If row.IsNewRow Then Continue For

                ' Serie-Número (serie-numero): "T001-000123".
                Dim serieNumero As String = ObtenerValorCelda(row.Index, COL_DOCUMENTO).Trim()
                Dim codComp As String = ObtenerValorCelda(row.Index, COL_ID_TIPODOC).Trim()

                ' Necesitamos ambos campos.
                If serieNumero.Length = 0 OrElse codComp.Length = 0 Then Continue For

                ' Position 0 is rejected as well as -1, so a leading dash never gives an empty
                ' serie when the value is split again below.
                Dim posGuion As Integer = serieNumero.LastIndexOf("-"c)
                If posGuion <= 0 Then Continue For  ' no es serie-numero (ticket, boleto, etc.)

                If soloRojos Then
                    ' sólo filas ROJAS.
                    Dim cSire As Color
                    ' Colours are compared with ToArgb because Color equality also compares names,
                    ' and a stored colour may not be equal to one built with FromArgb.
                    If Not _colorSire.TryGetValue(serieNumero, cSire) OrElse cSire.ToArgb() <> rojoSire.ToArgb() Then Continue For
                End If

                ' Only row indices are kept, and the loop below reads cells again by index after
                ' each Await, so rows must keep their positions while validation runs.
                filasObjetivo.Add(row.Index)
            Next

            EventLogHelper.LogInfo($"ValidarSUNAT inicio: soloRojos={soloRojos} objetivos={filasObjetivo.Count} filas={MGrid.Rows.Count} colorSire={_colorSire.Count}", "CajaChica")

            If filasObjetivo.Count = 0 Then
                If avisarSinObjetivos Then
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay comprobantes con serie-número para validar en SUNAT.", MessageBoxEffects.MessageType.Warning)
                End If
                Exit Function
            End If

            ' The button stays disabled until the Finally, so a second click cannot start another
            ' pass while requests are still running.
            btnValidarSunat.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            ' --- Obtener instancia singleton del cliente ---
            Dim sunat = JalraLiaApiClient.ObtenerInstancia()

            Dim cntAceptados As Integer = 0
            Dim cntAnulados As Integer = 0
            Dim cntNoExiste As Integer = 0
            Dim cntSinDatos As Integer = 0
            Dim cntErrores As Integer = 0
            Dim primerError As String = Nothing

            Dim colorAceptado As Color = Color.FromArgb(232, 245, 233)   ' verde
            Dim colorRechazado As Color = Color.FromArgb(253, 231, 231)   ' rojo
            Dim colorAnulado As Color = Color.FromArgb(237, 221, 246)   ' lila

            ' Requests run one at a time, and each row waits for the previous one to finish.
            For Each idxFila As Integer In filasObjetivo
                Dim serieNumero As String = ObtenerValorCelda(idxFila, COL_DOCUMENTO).Trim()
                Dim codComp As String = ObtenerValorCelda(idxFila, COL_ID_TIPODOC).Trim()
                Dim docProveedor As String = ObtenerValorCelda(idxFila, COL_PROVEEDOR).Trim()
                Dim montoTxtGrid As String = ObtenerValorCelda(idxFila, COL_MONTO).Trim()
                Dim fechaTxtGrid As String = ObtenerValorCelda(idxFila, COL_FECHA_OP).Trim()

                Dim idxGuion As Integer = serieNumero.LastIndexOf("-"c)
                Dim serieComp As String = serieNumero.Substring(0, idxGuion).Trim().ToUpperInvariant()
                Dim numeroComp As String = serieNumero.Substring(idxGuion + 1).Trim()
                Dim numeroComp_Long As Long = 0
                ' A number such as "000123" is sent as "123". Rows with a non-numeric or zero
                ' number are skipped, and no counter includes them.
                If Not Long.TryParse(numeroComp, numeroComp_Long) OrElse numeroComp_Long <= 0 Then Continue For

                ' --- Buscar RUC de proveedor, fecha y monto en SIRE ---
                Dim datosSireProv As List(Of SireDocumentoInfo) = BuscarDatosEnSIRE(serieNumero)
                ' Only the first SIRE match is used, even when there are several.
                Dim hallandoEncontrado As Boolean = (datosSireProv IsNot Nothing AndAlso datosSireProv.Count > 0)

                ' RUC de PROVEEDOR.  Vía 1: fila SIRE; Vía 2: maestro de BD.
                Dim rucProv As String = If(hallandoEncontrado, datosSireProv(0).RucProveedor, "")
                If rucProv Is Nothing OrElse rucProv.Trim.Length <> 11 Then
                    rucProv = ObtenerRucProveedorDesdeBD(docProveedor)
                End If
                If rucProv Is Nothing OrElse rucProv.Trim.Length <> 11 Then
                    cntSinDatos += 1
                    MGrid.Rows(idxFila).Cells(COL_DOCUMENTO).ToolTipText = "No se pudo validar en SUNAT: falta el RUC del proveedor (agréguelo en el maestro de proveedores)."
                    Continue For
                End If
                rucProv = rucProv.Trim

                ' Monto: preferir SIRE; caer al grid si SIRE trajo 0.
                Dim montoValidar As Decimal = 0D
                If hallandoEncontrado AndAlso datosSireProv(0).MontoTotal > 0 Then
                    montoValidar = datosSireProv(0).MontoTotal
                Else
                    ' Commas are removed as thousands separators, so "1,250.50" becomes "1250.50".
                    ' If parsing fails, the amount stays at 0 and is still sent.
                    Decimal.TryParse(montoTxtGrid.Replace(",", ""), montoValidar)
                End If

                ' Fecha de EMISIÓN del comprobante (formato dd/MM/yyyy).  SUNAT valida coincidencia
                ' exacta sobre esta fecha; priorizamos la de SIRE si existe.
                Dim fechaValidar As String = ""
                ' If neither the SIRE date nor the grid date can be parsed, the request is still
                ' sent with an empty date.
                Dim fechaComp As DateTime
                If hallandoEncontrado AndAlso Not String.IsNullOrWhiteSpace(datosSireProv(0).FechaEmision) _
                   AndAlso TryParseFechaOperacion(datosSireProv(0).FechaEmision, fechaComp) Then
                    fechaValidar = fechaComp.ToString("dd/MM/yyyy")
                ElseIf TryParseFechaOperacion(fechaTxtGrid, fechaComp) Then
                    fechaValidar = fechaComp.ToString("dd/MM/yyyy")
                End If

                ' --- Validar el comprobante en la API oficial de SUNAT ---
                Dim resultado As ComprobanteResult =
                    Await sunat.ValidarComprobanteOficialAsync(
                        rucProv,
                        codComp,
                        serieComp,
                        numeroComp_Long.ToString(),
                        fechaValidar,
                        montoValidar
                    )

                ' A failed call leaves the row's colour and tooltip as they were and adds to the
                ' error count only.
                If resultado Is Nothing OrElse Not resultado.Exitoso Then
                    cntErrores += 1
                    If primerError Is Nothing Then
                        primerError = If(resultado Is Nothing, "respuesta vacía", resultado.MensajeError)
                    End If
                    EventLogHelper.LogInfo($"ValidarSUNAT fila doc={serieNumero} ruc={rucProv} fecha={fechaValidar} monto={montoValidar} => FALLO: {If(resultado Is Nothing, "null", resultado.MensajeError)}", "CajaChica")
                    ' A credentials error stops the loop. The rows after it are not sent and are
                    ' not counted anywhere.
                    If resultado IsNot Nothing AndAlso resultado.MensajeError IsNot Nothing AndAlso resultado.MensajeError.Contains("Credenciales de API SUNAT") Then
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, resultado.MensajeError, MessageBoxEffects.MessageType.Warning)
                        Exit For
                    End If
                    Continue For
                End If

                ' Se pinta el resultado SUNAT (rojo/verde/lila) + tooltip + persistencia de estado.
                Dim estadoSunat As String = resultado.EstadoCpe
                ' This Select Case and the colour Select Case below must treat the same states
                ' alike. "1" and "3" count as accepted, and any other value, including Nothing,
                ' counts as not found.
                Select Case estadoSunat
                    Case "1", "3"
                        cntAceptados += 1
                    Case "2"    ' ANULADO
                        cntAnulados += 1
                    Case Else
                        cntNoExiste += 1
                End Select

                Dim colorNuevo As Color
                Dim tooltipSunat As String
                Select Case estadoSunat
                    Case "1", "3"
                        colorNuevo = colorAceptado
                        tooltipSunat = String.Format("SUNAT: {0} (validado en línea {1:dd/MM HH:mm}).", resultado.DescripcionEstado, DateTime.Now)
                    Case "2"
                        colorNuevo = colorAnulado
                        tooltipSunat = "SUNAT: ANULADO (comunicado en una baja). No usar para gasto ni crédito fiscal."
                    Case Else
                        colorNuevo = colorRechazado
                        tooltipSunat = String.Format("SUNAT: {0}. Revise que la FECHA DE EMISIÓN y el MONTO TOTAL sean EXACTOS (SUNAT los valida); si están bien, reclame al proveedor.", resultado.DescripcionEstado)
                End Select

                EventLogHelper.LogInfo($"ValidarSUNAT fila doc={serieNumero} ruc={rucProv} fecha={fechaValidar} monto={montoValidar} => estado={resultado.EstadoCpe} {resultado.DescripcionEstado}", "CajaChica")
                ' Colour and state are keyed by serie-número, so duplicate rows with the same
                ' number share one result.
                _colorSire(serieNumero) = colorNuevo
                MGrid.Rows(idxFila).Cells(COL_DOCUMENTO).ToolTipText = tooltipSunat

                ' Persistir el estado SUNAT.
                _estadoSunat(serieNumero) = resultado.EstadoCpe
                ' Each result is stored as soon as it arrives, so the rows already checked keep
                ' their state if the loop is stopped later.
                PersistirEstadoSunat(serieNumero, resultado.EstadoCpe)
            Next

            ' Forzar repintado de colores
            PintarEstadoSire()

            Dim resumen As String = String.Format(
                "Validación SUNAT — {0} aceptados, {1} anulados, {2} no existen/observados, {3} sin RUC.",
                cntAceptados, cntAnulados, cntNoExiste, cntSinDatos)
            EventLogHelper.LogInfo($"ValidarSUNAT FIN: {resumen} errores={cntErrores} primerError={primerError}", "CajaChica")

            ' The error replaces the summary only when no row got a SUNAT state. Rows left without
            ' a RUC do not count as validated.
            If primerError IsNot Nothing AndAlso (cntAceptados + cntAnulados + cntNoExiste) = 0 Then
                ' No pudo validarse ninguno: avisamos en lugar del resumen.
                Dim txtError As String = "No se pudo validar en SUNAT: " & primerError
                ' In modal mode the error box is shown even when mostrarResumen is False.
                If modal Then
                    MessageBox.Show(txtError, "Validar SUNAT", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ElseIf mostrarResumen Then
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, txtError, MessageBoxEffects.MessageType.Warning)
                End If
            ElseIf mostrarResumen Then
                ' Vía modal (MessageBox.Show): resumen al frente con la guía de colores.
                If modal Then
                    Dim resumenMultilinea As String = resumen & vbCrLf & vbCrLf &
                        "Verde = aceptado en SUNAT.  Lila = anulado.  Rojo = no existe." & vbCrLf &
                        "Un rojo que no cambió: la FECHA DE EMISIÓN o el MONTO TOTAL del comprobante no coinciden exacto con SUNAT (los valida), o el proveedor aún no lo declaró."
                    MessageBox.Show(resumenMultilinea, "Validar SUNAT", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, resumen, MessageBoxEffects.MessageType.Success)
                End If
            End If

        Catch ex As Exception
            ' Exceptions are always logged, but the user sees them only when mostrarResumen is
            ' True, whatever the value of modal.
            EventLogHelper.LogError("CajaChica: error validando en SUNAT", ex, Nothing)
            If mostrarResumen Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al validar en SUNAT: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
            End If
        Finally
            ' The inner Try guards the restore, because the form may have been disposed during an
            ' Await.
            Try
                Me.Cursor = cursorPrevio
                If btnValidarSunat IsNot Nothing Then btnValidarSunat.Enabled = True
            Catch
            End Try
        End Try
    End Function

    Private Async Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            ' Guardar runs synchronously before validation starts. If it throws, validation is
            ' skipped. Validation catches its own exceptions, so this handler sees only save
            ' errors.
            Guardar()
            ' Tras guardar, auto-validar SUNAT sobre las filas rojas.
            Await ValidarComprobantesSunatAsync(soloRojos:=True, mostrarResumen:=True, avisarSinObjetivos:=False)
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Error al guardar: {0}", ex.Message), MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub
End Class
