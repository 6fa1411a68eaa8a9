Imports MySql.Data.MySqlClient

Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "Variables de Estado"
    ' Estado actual cargado de la BD (para detectar cambios)

    ' Usuario que autorizó el último cierre/anulación de la caja actual
#End Region

#Region "Constantes"
    ' Índices de columnas
#End Region

#Region "Operaciones de Guardado"
    ''' <summary>
    ''' Guarda la caja chica y sus detalles, estados, compras asociadas y auditoría.
    ''' </summary>
    ''' <remarks>Actualizar el maestro, detalle, compras y totales en un mismo flujo de guardado.</remarks>
    Private Sub Guardar()
        PintarEstadoSire()

        ' ─────────────────────────────────────────────────────────────────────────
        ' VALIDACIÓN: el monto entregado debe ser mayor que cero.
        ' ─────────────────────────────────────────────────────────────────────────

        Dim montoEntregadoActual As Decimal = 0
        ' The comma is treated as a thousands separator, so "1,250.50" parses as 1250.50. Empty,
        ' unparseable, zero or negative amounts stop the save before any database work.
        If String.IsNullOrWhiteSpace(TxtEntregado.Text) OrElse Not Decimal.TryParse(TxtEntregado.Text.Replace(",", ""), montoEntregadoActual) OrElse montoEntregadoActual <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El monto entregado proviene de las asignaciones. Registre al menos una asignación o incremento (botón ""Asignación"").", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If

        ' Validar usuario responsable (gestor)
        If String.IsNullOrWhiteSpace(TxtUsuario.Text) Then
            TxtUsuario.Focus()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe indicar el gestor responsable.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        ' Validar moneda
        If dtmoneda.SelectedValue Is Nothing OrElse Not IsNumeric(dtmoneda.SelectedValue) Then
            dtmoneda.Focus()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar una moneda.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If

        ' Sobregiro y límite (ambos permiten continuar, pero piden confirmación)
        Dim totalFilas As Decimal = 0
        For Each row As DataGridViewRow In MGrid.Rows
            If row.IsNewRow OrElse Not EsFilaValida(row.Index) Then Continue For
            Dim mTxt = ObtenerValorCelda(row.Index, COL_MONTO)
            ' Blank cells, "0.00" and unparseable amounts add nothing to the total.
            If Not String.IsNullOrWhiteSpace(mTxt) AndAlso mTxt <> "0.00" Then
                Dim mTmp As Decimal
                If Decimal.TryParse(mTxt.Replace(",", ""), mTmp) Then totalFilas += mTmp
            End If
        Next
        ' For example, rows of 120.00 and 80.50 give 200.50 against 150.00 delivered, so the
        ' overdraft shown is 50.50. Answering Yes saves anyway, and SaldoaDevolver ends up
        ' negative.
        If totalFilas > montoEntregadoActual Then
            Dim exceso = totalFilas - montoEntregadoActual
            Dim sobregiroResp = MessageBox.Show(
                $"El total gastado (S/ {Format(totalFilas, "##,##0.00")}) supera el monto entregado (S/ {Format(montoEntregadoActual, "##,##0.00")}) en S/ {Format(exceso, "##,##0.00")}." & vbCrLf &
                "Se registrará un SOBREGIRO que deberá ser devuelto." & vbCrLf & vbCrLf &
                "¿Desea continuar?",
                "Sobregiro detectado",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Warning)
            If sobregiroResp = DialogResult.No Then Exit Sub
        End If

        Dim montoLimiteGuard As Decimal
        ' The limit applies only when it parses to a positive number. An empty or zero field means
        ' no limit is checked.
        If Decimal.TryParse(txtMontoLimite.Text.Replace(",", ""), montoLimiteGuard) AndAlso montoLimiteGuard > 0 Then
            If montoEntregadoActual > montoLimiteGuard Then
                Dim limResp = MessageBox.Show(
                    $"El monto entregado (S/ {Format(montoEntregadoActual, "##,##0.00")}) supera el límite autorizado (S/ {Format(montoLimiteGuard, "##,##0.00")})." & vbCrLf &
                    "¿Desea continuar de todas formas?",
                    "Límite excedido",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Warning)
                If limResp = DialogResult.No Then Exit Sub
            End If
        End If

        ' Validación de las filas de la grilla
        If Not ValidarFilasGridAntesDeGuardar() Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Hay filas con datos incompletos en la grilla.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If

        ' Documentos duplicados (en la misma caja y en otras cajas)
        If Not ValidarDocumentosNoDuplicados() Then Exit Sub

        ' An unchecked picker stores NULL instead of the shown date.
        Dim fechaLimiteGuardar As Date? = If(dtpFechaLimite.Checked, dtpFechaLimite.Value.Date, CType(Nothing, Date?))
        Dim montoLimiteGuardar As Decimal? = Nothing
        Dim montoLimTmp As Decimal
        ' The same rule applies when storing: a limit that is not positive is saved as NULL.
        If Decimal.TryParse(txtMontoLimite.Text.Replace(",", ""), montoLimTmp) AndAlso montoLimTmp > 0 Then montoLimiteGuardar = montoLimTmp

        ' An empty number marks a new fund. After the INSERT the label holds the new id, and every
        ' later step reads the id from it.
        Dim esNuevo As Boolean = String.IsNullOrWhiteSpace(LblNumero.Text)
        Dim accion As String = Nothing
        Dim detalleAudit As String = Nothing
        Dim filasGuardadas As Integer = 0
        Dim estadoAntes As Integer = _estadoCargado
        Dim tx As MySqlTransaction = Nothing

        ' ─────────────────────────────────────────────────────────────────────────
        ' Todas las escrituras (cabecera, detalle, pagos, moneda y estado)
        ' van en UNA transacción. Si cualquier paso falla se revierte entero y
        ' el usuario no queda con datos a medias.
        ' ─────────────────────────────────────────────────────────────────────────
        Try
            tx = DatabaseHelper.BeginTransaction()

            Dim nuevoEstado = EstadoSeleccionado()

            ' Si se va a cerrar/anular (desde un estado distinto al cerrante), el
            ' AFTER UPDATE necesita saber quién autorizó. @-variable en la misma
            ' sesión precede al UPDATE posterior que dispara el trigger.
            If (nuevoEstado = CajaChicaEstados.EST_CERRADA OrElse nuevoEstado = CajaChicaEstados.EST_ANULADA) AndAlso
               _estadoCargado <> nuevoEstado Then
                ' Throwing here lands in the Catch below. The transaction is rolled back before
                ' any row is written, and the text is shown to the user.
                If String.IsNullOrEmpty(_autorizadorCierre) Then
                    Throw New Exception("Cerrar o anular la caja chica requiere autorización de un administrador.")
                End If
                EjecutarNonQueryTx(tx, "SET @cajachica_cierre_autoriza = @a",
                    {P("@a", _autorizadorCierre)})
            End If

            ' A new fund is always inserted as ABIERTA. The state chosen in cbEstado is applied by
            ' the final UPDATE near the end of this transaction, after the authorization variable
            ' is set.
            If esNuevo Then
                EjecutarNonQueryTx(tx,
                                   "INSERT INTO tbl_cajachicah (Fecha, id_Usuario, id_moneda, Gestor, Motivo, MontoEntregado, estado, fecha_limite, monto_limite) " &
                                   "VALUES (@fecha, @usuario, @moneda, @gestor, @motivo, @entregado, @estado, @flim, @mlim)",
                                   {P("@fecha", TxtDesde.Value.Date),
                                    P("@usuario", BDTools._usuarioLogueado),
                                    P("@moneda", Convert.ToInt32(dtmoneda.SelectedValue)),
                                    P("@gestor", ObtenerGestorParaGuardar()),
                                    P("@motivo", TxtComent.Text.Trim().ToUpper()),
                                    MySqlParameterHelper.CreateDecimalParameter("@entregado", montoEntregadoActual),
                                    P("@estado", CajaChicaEstados.EST_BORRADOR),
                                    MySqlParameterHelper.CreateDateParameter("@flim", fechaLimiteGuardar),
                                    MySqlParameterHelper.CreateDecimalParameter("@mlim", montoLimiteGuardar)})
                ' LAST_INSERT_ID() dentro de la misma sesión/tx siempre refleja el
                ' último INSERT propio, aun con triggers de auditoría intermedios.
                LblNumero.Text = Convert.ToString(EjecutarScalarTx(tx, "SELECT LAST_INSERT_ID()"))
                accion = "CREAR"
                detalleAudit = $"Monto={montoEntregadoActual}, Gestor={TxtUsuario.Text}"
            Else
                ' Estado guardado en BD, para detectar el cambio de estado
                Dim estadoEnBD = Convert.ToString(EjecutarScalarTx(tx,
                    "SELECT estado FROM tbl_cajachicah WHERE id=@id",
                    {P("@id", CInt(LblNumero.Text))}))
                Dim estadoNuevo = EstadoSeleccionado().ToString

                EjecutarNonQueryTx(tx,
                                   "UPDATE tbl_cajachicah SET Fecha=@fecha, id_moneda=@moneda, Gestor=@gestor, Motivo=@motivo, MontoEntregado=@entregado, fecha_limite=@flim, monto_limite=@mlim WHERE id=@id",
                                   {P("@fecha", TxtDesde.Value.Date),
                                    P("@moneda", Convert.ToInt32(dtmoneda.SelectedValue)),
                                    P("@gestor", ObtenerGestorParaGuardar()),
                                    P("@motivo", TxtComent.Text.Trim().ToUpper()),
                                    MySqlParameterHelper.CreateDecimalParameter("@entregado", montoEntregadoActual),
                                    MySqlParameterHelper.CreateDateParameter("@flim", fechaLimiteGuardar),
                                    MySqlParameterHelper.CreateDecimalParameter("@mlim", montoLimiteGuardar),
                                    P("@id", CInt(LblNumero.Text))})

                If estadoEnBD <> estadoNuevo Then
                    accion = CajaChicaEstados.AccionAuditoria(EstadoSeleccionado)
                    detalleAudit = $"Estado: {CajaChicaEstados.NombreEstado(_estadoCargado)}→{CajaChicaEstados.NombreEstado(EstadoSeleccionado)}"
                Else
                    accion = "MODIFICAR"
                    detalleAudit = $"Monto={montoEntregadoActual}"
                End If
            End If

            Dim idCaja As Integer = CInt(LblNumero.Text)

            ' ESTADOS Y APROBACIONES, nuevo estado desde cbEstado.
            Dim nuevoEstado2 As Integer = EstadoSeleccionado()
            ' Aprobado: estampar al pasar a aprobado desde otro estado.
            If nuevoEstado2 = CajaChicaEstados.EST_APROBADA AndAlso _estadoCargado <> CajaChicaEstados.EST_APROBADA Then
                EjecutarNonQueryTx(tx, "UPDATE tbl_cajachicah SET aprobado_por=@u, fecha_aprobacion=NOW() WHERE id=@id",
                                   {P("@u", BDTools._usuarioLogueado), P("@id", idCaja)})
            ElseIf nuevoEstado2 = CajaChicaEstados.EST_OBSERVADA AndAlso _estadoCargado = CajaChicaEstados.EST_APROBADA Then
                EjecutarNonQueryTx(tx, "UPDATE tbl_cajachicah SET aprobado_por=NULL, fecha_aprobacion=NULL WHERE id=@id",
                                   {P("@id", idCaja)})
            End If

            ' VALIDAR ACCIÓN DEL USUARIO SEGÚN ESTADO
            Dim puedeEditar As Boolean = esNuevo OrElse CajaChicaEstados.EsEditable(_estadoCargado)

            ' GUARDAR GRILLA: DETALLE DE LA CAJA
            If puedeEditar Then
                ' Obtener el maximo seq actual para asignar los nuevos
                Dim seqMax As Integer = SafeInteger(EjecutarScalarTx(tx, "SELECT IFNULL(MAX(seq),0) FROM tbl_cajachicad WHERE id=@id", {P("@id", idCaja)}))
                ' Rows added one by one before a save can carry the same seq (each took MAX+1 of the
                ' saved lines), so new numbers start above every seq in the grid and a repeated one
                ' is renumbered; otherwise the later row would overwrite the earlier one.
                Dim seqUsados As New HashSet(Of Integer)
                For Each r As DataGridViewRow In MGrid.Rows : seqMax = Math.Max(seqMax, SafeInteger(ObtenerValorCelda(r.Index, COL_SECUENCIA))) : Next

                For Each row As DataGridViewRow In MGrid.Rows
                    If row.IsNewRow OrElse Not EsFilaValida(row.Index) Then Continue For

                    Dim vDesc As String = ObtenerValorCelda(row.Index, COL_DESCRIPCION)
                    ' Placeholder rows are never written. The duplicate check skips them in the
                    ' same way.
                    If vDesc = "(Vacío - Sin documento)" Then Continue For

                    Dim vSec As Integer = SafeInteger(ObtenerValorCelda(row.Index, COL_SECUENCIA))
                    If vSec <= 0 OrElse Not seqUsados.Add(vSec) Then
                        seqMax += 1
                        vSec = seqMax
                    End If
                    ' Writing the sequence back into column 0 matters beyond the display.
                    ' SincronizarComprasPagoTx reads column 0 for id_cajachica_fila, so the
                    ' payment row and the detail row share the same seq.
                    EstablecerValorCelda(row.Index, COL_SECUENCIA, vSec) ' Actualizar el grid

                    Dim tipdoc As String = ObtenerValorCelda(row.Index, COL_ID_TIPODOC)
                    Dim docDescrip As String = ObtenerValorCelda(row.Index, COL_TIPODOC)
                    ' When the type id is missing, it is resolved from the document description.
                    ' The same fallback applies to the provider on the following lines.
                    If String.IsNullOrEmpty(tipdoc) AndAlso Not String.IsNullOrWhiteSpace(docDescrip) Then tipdoc = ObtenerIdTipoDocumento(docDescrip)
                    Dim idProv As Integer = SafeInteger(ObtenerValorCelda(row.Index, COL_ID_PROVEEDOR))
                    If idProv = 0 Then
                        Dim provTexto = ObtenerValorCelda(row.Index, COL_PROVEEDOR)
                        If Not String.IsNullOrWhiteSpace(provTexto) Then idProv = ObtenerIdProveedor(provTexto)
                    End If
                    Dim monto As Decimal = SafeDecimal(ObtenerValorCelda(row.Index, COL_MONTO))

                    ' Sincronizar el id_compra persistido para esta fila
                    Dim idCompraFila As Integer = ObtenerIdCompraFila(row, tx)
                    Dim paramIdCompra As MySqlParameter =
                        If(idCompraFila > 0,
                           P("@idcompra", idCompraFila),
                           MySqlParameterHelper.CreateParameter("@idcompra", DBNull.Value, Nothing))

                    ' fecha_operacion: NULL si la fila está vacía (columna FECHA)
                    Dim objFechaOp As Object = DBNull.Value
                    Dim fechaStr As String = ObtenerValorCelda(row.Index, COL_FECHA_OP)
                    If Not String.IsNullOrWhiteSpace(fechaStr) Then
                        Dim dtFila As DateTime
                        ' A date that cannot be parsed is stored as NULL without stopping the
                        ' save.
                        If TryParseFechaOperacion(fechaStr, dtFila) Then objFechaOp = dtFila.Date
                    End If

                    ' referencia libre para filas sin comprobante (COMISIONES/TICKETS/LUZ)
                    Dim vRef As String = ObtenerValorCelda(row.Index, COL_REFERENCIA)

                    ' Estado SUNAT del comprobante, tomado del diccionario por documento.
                    Dim filaDoc = ObtenerValorCelda(row.Index, COL_DOCUMENTO).Trim()
                    Dim paramEstadoSunat As Object = DBNull.Value
                    Dim estadoSunatTexto As String = Nothing
                    ' A document with no entry, or an empty entry, stores estado_sunat as NULL.
                    If _estadoSunat.TryGetValue(filaDoc, estadoSunatTexto) AndAlso Not String.IsNullOrEmpty(estadoSunatTexto) Then
                        paramEstadoSunat = estadoSunatTexto
                    End If

                    EjecutarNonQueryTx(tx,
                        "INSERT INTO tbl_cajachicad (id, seq, tipdoc, documento, id_proveedor, proveedor, descripcion, monto, ceco, fecha_operacion, referencia, id_compra, estado_sunat) " &
                        "VALUES (@id, @seq, @tipdoc, @doc, @idprov, @prov, @desc, @monto, @ceco, @fecop, @ref, @idcompra, @estsun) " &
                        "ON DUPLICATE KEY UPDATE tipdoc=VALUES(tipdoc), documento=VALUES(documento), id_proveedor=VALUES(id_proveedor), " &
                        "proveedor=VALUES(proveedor), descripcion=VALUES(descripcion), monto=VALUES(monto), ceco=VALUES(ceco), " &
                        "fecha_operacion=VALUES(fecha_operacion), referencia=VALUES(referencia), id_compra=VALUES(id_compra), estado_sunat=VALUES(estado_sunat)",
                        {P("@id", idCaja),
                         P("@seq", vSec),
                         P("@tipdoc", tipdoc),
                         P("@doc", ObtenerValorCelda(row.Index, COL_DOCUMENTO)),
                         P("@idprov", idProv),
                         P("@prov", ObtenerValorCelda(row.Index, COL_PROVEEDOR)),
                         P("@desc", vDesc),
                         MySqlParameterHelper.CreateDecimalParameter("@monto", monto),
                         P("@ceco", ObtenerValorCelda(row.Index, COL_CECO)),
                         P("@fecop", objFechaOp),
                         P("@ref", If(String.IsNullOrWhiteSpace(vRef), CType(DBNull.Value, Object), CType(vRef, Object))),
                         paramIdCompra,
                         P("@estsun", paramEstadoSunat)})
                    ' Stays at zero when the fund was not editable, and the final message then
                    ' reports a save without detail.
                    filasGuardadas += 1
                Next
            End If

            ' ─────────────────────────────────────────────────────────────────────────
            ' Recrear tbl_compras_pago en la misma tx antes de recalcular totales.
            ' ─────────────────────────────────────────────────────────────────────────
            SincronizarComprasPagoTx(tx, idCaja)

            ' ACTUALIZAR TOTALES y SALDO A DEVOLVER
            EjecutarNonQueryTx(tx,
                "UPDATE tbl_cajachicah h " &
                "SET MontoGastado = IFNULL((SELECT SUM(monto) FROM tbl_cajachicad WHERE id=h.id),0), SaldoaDevolver = IFNULL(h.MontoEntregado,0) - IFNULL((SELECT SUM(monto) FROM tbl_cajachicad WHERE id=h.id),0) " &
                "WHERE h.id=@id", {P("@id", idCaja)})

            ' CAMBIO DE ESTADO
            EjecutarNonQueryTx(tx, "UPDATE tbl_cajachicah SET estado=@estado WHERE id=@id", {P("@estado", nuevoEstado2), P("@id", idCaja)})

            DatabaseHelper.CommitTransaction(tx)
            ' Clearing tx after commit keeps the Catch from trying to roll back a transaction that
            ' is already committed.
            tx = Nothing
            ' The loaded state is updated only after commit. A failed save keeps the previous
            ' value, so a retry re-evaluates authorization and approval against the state still in
            ' the database.
            _estadoCargado = nuevoEstado2
        Catch ex As Exception
            ' Errors raised during rollback are swallowed so the message and log show the original
            ' failure.
            If tx IsNot Nothing Then
                Try
                    DatabaseHelper.RollbackTransaction(tx)
                Catch
                End Try
            End If
            EventLogHelper.LogError("CajaChica: error al guardar (se revirtió la transacción)", ex, Nothing)
            ' A new box that was rolled back does not exist: its number is cleared again.
            If esNuevo Then LblNumero.Text = ""
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo guardar: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
            Exit Sub
        End Try

        ' Auditoría: fuera del tx (post-commit, best effort).
        If Not String.IsNullOrEmpty(accion) Then
            ' The audit runs after commit. If it fails, the save remains in place.
            RegistrarAuditoria(CInt(LblNumero.Text), accion, detalleAudit)
        End If

        ' Notificar cambio de estado si cambió
        If _estadoCargado <> estadoAntes Then
            ' This is reached only after a successful commit, because the failure path exits
            ' before it.
            NotificadorCajaChica.NotificarCambioEstado(CInt(LblNumero.Text), estadoAntes, _estadoCargado, BDTools._usuarioLogueado)
        End If

        ' ACTUALIZAR UI
        Calculos(CInt(LblNumero.Text))
        btnimprimir.Enabled = True
        btnPrint.Enabled = True
        btnExcel.Enabled = True

        Dim mensaje As String
        If filasGuardadas = 0 Then
            mensaje = $"Caja Chica #{LblNumero.Text} guardada sin documentos de detalle."
        Else
            mensaje = $"Caja Chica #{LblNumero.Text} guardada correctamente — {filasGuardadas} documento(s)."
        End If
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, mensaje, MessageBoxEffects.MessageType.Success)
    End Sub

    ''' <summary>
    ''' Devuelve el id_compra asociado a una fila leyendo el Tag (preferido) o reconstruyendo el vínculo por serie + número.
    ''' </summary>
    ''' <param name="row">Fila de la grilla con el documento de compra.</param>
    ''' <param name="tx">Transacción activa usada cuando hay que buscar el vínculo en la base.</param>
    ''' <returns>El id de la compra asociada o cero cuando no existe vínculo.</returns>
    Private Function ObtenerIdCompraFila(row As DataGridViewRow, tx As MySqlTransaction) As Integer
        ' Ruta 1: el Tag ya lo conoce (documento anexado/seleccionado en sesión)
        Dim meta = TryCast(row.Tag, Dictionary(Of String, Object))
        ' A Tag link takes priority even if the document text was edited afterwards. The database
        ' lookup runs only when the Tag has no id_compra.
        If meta IsNot Nothing AndAlso meta.ContainsKey("id_compra") Then
            Return Convert.ToInt32(meta("id_compra"))
        End If
        ' Ruta 2: re-vincular por serie+numero (cubre filas cargadas de BD)
        Dim documento = ObtenerValorCelda(row.Index, COL_DOCUMENTO).Trim()
        If documento.Length > 0 AndAlso documento.Contains("-") Then
            ' The split is on the last hyphen, so a series can contain hyphens. "F001-00012" gives
            ' series "F001" and number 12. The CAST in the query makes stored "00012" match 12.
            Dim ultimoGuion = documento.LastIndexOf("-"c)
            Dim serie = documento.Substring(0, ultimoGuion)
            Dim numero As Integer
            ' A non-numeric part after the hyphen leaves the row unlinked, and the function
            ' returns 0.
            If Integer.TryParse(documento.Substring(ultimoGuion + 1), numero) Then
                Dim idObj = EjecutarScalarTx(tx, "SELECT id FROM tbl_compras_cabecera WHERE serie=@serie AND CAST(numero AS UNSIGNED)=@num LIMIT 1",
                                             {P("@serie", serie), P("@num", numero)})
                If idObj IsNot Nothing AndAlso Not Convert.IsDBNull(idObj) Then
                    Dim idCompra = Convert.ToInt32(idObj)
                    If idCompra > 0 Then
                        ' The found id is cached in the Tag so later reads in the same save, and
                        ' later saves, skip the query.
                        If row.Tag Is Nothing Then row.Tag = New Dictionary(Of String, Object)()
                        CType(row.Tag, Dictionary(Of String, Object))("id_compra") = idCompra
                        Return idCompra
                    End If
                End If
            End If
        End If
        ' Zero means no link, and the caller stores id_compra as NULL.
        Return 0
    End Function

    ''' <summary>
    ''' Dentro de una transacción existente, reescribe los pagos vinculados a la
    ''' caja y actualiza el estado de cada compra afectada (PAGADO / PARCIAL / PENDIENTE).
    ''' </summary>
    ''' <remarks>Recalcula los pagos y el estado de la compra dentro de la misma transacción.</remarks>
    Private Sub SincronizarComprasPagoTx(tx As MySqlTransaction, idCaja As Integer)
        ' The linked purchase ids are collected before the DELETE because they cannot be read
        ' afterwards. A purchase whose row was removed from the grid still gets its status
        ' recalculated without this fund's payment.
        Dim comprasAfectadas As New List(Of Integer)
        Using cmd As New MySqlCommand("SELECT DISTINCT id_compra FROM tbl_compras_pago WHERE id_cajachica=@id AND id_compra IS NOT NULL", tx.Connection, tx)
            cmd.Parameters.Add(P("@id", idCaja))
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    comprasAfectadas.Add(Convert.ToInt32(dr(0)))
                End While
            End Using
        End Using
        ' Every payment of this fund is deleted and rebuilt from the grid. A row that no longer
        ' carries an id_compra in its Tag therefore loses its payment on every save.
        EjecutarNonQueryTx(tx, "DELETE FROM tbl_compras_pago WHERE id_cajachica=@id", {P("@id", idCaja)})
        For Each idC In comprasAfectadas
            ActualizarEstadoCompraTx(tx, idC)
        Next

        ' Re-inserta los pagos desde las filas del grid (solo las que tienen id_compra).
        Dim fechaPago As Date = TxtDesde.Value.Date
        For Each row As DataGridViewRow In MGrid.Rows
            If row.IsNewRow OrElse Not EsFilaValida(row.Index) Then Continue For
            Dim meta = TryCast(row.Tag, Dictionary(Of String, Object))
            If meta Is Nothing OrElse Not meta.ContainsKey("id_compra") Then Continue For
            Dim idCompra As Integer = Convert.ToInt32(meta("id_compra"))
            Dim monto As Decimal = SafeDecimal(ObtenerValorCelda(row.Index, COL_MONTO))
            Dim seq As Integer = SafeInteger(ObtenerValorCelda(row.Index, COL_SECUENCIA))
            ' Rows with a zero or negative amount create no payment. INSERT IGNORE skips silently
            ' any row the table rejects as a duplicate.
            If idCompra > 0 AndAlso monto > 0 Then
                EjecutarNonQueryTx(tx,
                    "INSERT IGNORE INTO tbl_compras_pago (id_compra, fecha_pago, monto, tipo_pago, referencia, id_cajachica, id_cajachica_fila, usuario) " &
                    "VALUES (@idc, @fecha, @monto, 'CAJA_CHICA', @ref, @idcaja, @seq, USER())",
                    {P("@idc", idCompra), P("@fecha", fechaPago),
                     MySqlParameterHelper.CreateDecimalParameter("@monto", monto),
                     P("@ref", "CC#" & idCaja), P("@idcaja", idCaja), P("@seq", seq)})
                ' Status is recomputed after each insert from the full payment sum. When several
                ' rows point to the same purchase, the last call reflects all of them.
                ActualizarEstadoCompraTx(tx, idCompra)
            End If
        Next
    End Sub

    ''' <summary>Actualiza (en la tx) estado agregado total_pagado y estado de una compra.</summary>
    Private Sub ActualizarEstadoCompraTx(tx As MySqlTransaction, idCompra As Integer)
        ' For example, with total 500: payments of 200 give PARCIAL, and 500 or more give PAGADO.
        ' No payments give total_pagado 0 and PENDIENTE.
        EjecutarNonQueryTx(tx,
            "UPDATE tbl_compras_cabecera " &
            "SET total_pagado = COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra=@idcompra), 0), " &
            "estado = CASE " &
            "  WHEN COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra=@idcompra), 0) >= total THEN 'PAGADO' " &
            "  WHEN COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra=@idcompra), 0) > 0 THEN 'PARCIAL' " &
            "  ELSE 'PENDIENTE' END " &
            "WHERE id=@idcompra",
            {P("@idcompra", idCompra)})
    End Sub

    ''' <summary>
    ''' Verifica si una fila del grid tiene la estructura mínima para guardarse.
    ''' </summary>
    ''' <param name="row">Fila de la grilla.</param>
    ''' <returns>True si la fila puede persistirse.</returns>
    Private Function ValidarFilaParaGuardar(row As DataGridViewRow) As Boolean
        Return EsFilaValida(row.Index)
    End Function

    ''' <summary>
    ''' Valida las filas (documentos) del grid antes de guardar.
    ''' Recorre todas las filas y valida cada una con EsFilaValida().
    ''' Si hay filas incompletas, muestra un mensaje descriptivo con sus números.
    ''' </summary>
    ''' <returns>True si se puede continuar con el guardado, False si solo hay filas incompletas.</returns>
    Private Function ValidarFilasGridAntesDeGuardar() As Boolean
        ' Returns False only when there are partial rows and no valid row. An all-empty grid
        ' returns True and saves the header alone. With one valid row and one partial row, the
        ' user is warned, True is returned, and the partial row is skipped.
        Dim tieneFilaValida As Boolean = False
        Dim numerosOmitidos As New List(Of Integer) ' Filas omitidas por incompletas
        For Each row As DataGridViewRow In MGrid.Rows
            If row.IsNewRow Then Continue For
            If EsFilaValida(row.Index) Then
                tieneFilaValida = True
            ElseIf Not EsFilaVacia(row.Index) Then
                ' Fila parcialmente llena: se omitirá del guardado
                numerosOmitidos.Add(row.Index + 1)
            End If
            ' Filas completamente vacías: se ignoran
        Next

        ' Advertir sobre filas que se omitirán al guardar
        If numerosOmitidos.Count > 0 Then
            Dim msgOmitidos = "Las siguientes filas tienen datos incompletos o inválidos y no se guardarán:" & vbCrLf
            For Each n In numerosOmitidos
                msgOmitidos &= $"• Fila {n}" & vbCrLf
            Next
            msgOmitidos &= vbCrLf & "Por favor, complete todos los campos requeridos o elimine estas filas."
            MessageBox.Show(msgOmitidos,
                "Filas con errores", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        If Not tieneFilaValida AndAlso numerosOmitidos.Count > 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Detecta documentos repetidos en el grid (mismo proveedor + mismo doc) y, si hay positivo,
    ''' bloquea el guardado con un aviso que muestra el documento y las filas involucradas.
    ''' También cruza contra la BD: si el comprobante ya está registrado en otra caja chica, bloquea.
    ''' </summary>
    ''' <returns>True si todos los documentos son únicos (no hay duplicados), False si hay duplicados.</returns>
    Private Function ValidarDocumentosNoDuplicados() As Boolean
        Dim numeroCajaActual As Integer = SafeInteger(LblNumero.Text)
        ' The key combines provider id and document, compared case-insensitively. The same number
        ' from a different provider is allowed.
        Dim vistos As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For Each r As DataGridViewRow In MGrid.Rows
            If r.IsNewRow OrElse Not EsFilaValida(r.Index) Then Continue For

            Dim descripcion As String = ObtenerValorCelda(r.Index, COL_DESCRIPCION)
            If descripcion = "(Vacío - Sin documento)" Then Continue For

            Dim doc As String = ObtenerValorCelda(r.Index, COL_DOCUMENTO).Trim()
            If doc.Length = 0 Then Continue For

            Dim idProv As Integer = SafeInteger(ObtenerValorCelda(r.Index, COL_ID_PROVEEDOR))
            If idProv = 0 Then
                Dim provTexto = ObtenerValorCelda(r.Index, COL_PROVEEDOR)
                If Not String.IsNullOrWhiteSpace(provTexto) Then idProv = ObtenerIdProveedor(provTexto)
            End If
            ' Rows whose provider cannot be resolved skip both the grid check and the database
            ' check.
            If idProv = 0 Then Continue For

            ' Duplicado dentro de la misma grilla
            Dim k = idProv & "|" & doc.ToUpperInvariant()
            If vistos.ContainsKey(k) Then
                MessageBox.Show(Main,
                    $"El documento «{doc}» del mismo proveedor está repetido en la grilla (filas {vistos(k)} y {r.Index + 1})." & vbCrLf & vbCrLf &
                    "No se puede registrar el mismo documento dos veces.",
                    "Documento duplicado", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            vistos(k) = r.Index + 1

            ' Duplicado contra otras cajas chicas guardadas (misma validación que AL SALIR de la celda).
            Try
                Dim otraCaja As String
                ' This transaction only reads, and the rollback in Finally ends it without writes.
                ' The query excludes the fund being saved.
                Dim txBusqueda As MySqlTransaction = DatabaseHelper.BeginTransaction()
                Try
                    otraCaja = Convert.ToString(EjecutarScalarTx(txBusqueda,
                        "SELECT d.id FROM tbl_cajachicad d JOIN tbl_cajachicah h ON h.id = d.id " &
                        "WHERE d.id_proveedor = @idprov AND TRIM(d.documento) = @doc " &
                        "AND d.id <> @idcaja AND h.estado <> 99 LIMIT 1",
                        {P("@idprov", idProv), P("@doc", doc), P("@idcaja", numeroCajaActual)}))
                Finally
                    DatabaseHelper.RollbackTransaction(txBusqueda)
                End Try
                ' An empty result or "0" counts as no match in another fund.
                If Not String.IsNullOrWhiteSpace(otraCaja) AndAlso otraCaja <> "0" Then
                    MessageBox.Show(Main,
                        $"El documento «{doc}» de ese proveedor ya está registrado en la caja chica #{otraCaja}." & vbCrLf & vbCrLf &
                        "No se puede registrar el mismo comprobante en dos cajas chicas.",
                        "Documento duplicado", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Catch
                ' Consulta best-effort: ante fallo de red, no bloquea el guardado.
            End Try
        Next
        Return True
    End Function

    ''' <summary>
    ''' Sanitiza texto libre para usarlo dentro de consultas SQL.
    ''' </summary>
    ''' <param name="value">Texto a sanitizar.</param>
    ''' <returns>El texto sin espacios extremos y con las comillas simples duplicadas.</returns>
    Private Function SafeString(value As Object) As String
        ' Nothing and DBNull both yield an empty string.
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return value.ToString().Trim().Replace("'", "''")
    End Function

#End Region
End Class
