Imports MySql.Data.MySqlClient

Module FlujoPedido

    ''' <summary>
    ''' Datos del pedido que recibe el flujo de facturación.
    ''' </summary>
    Public Class FlujoCtx
        Public Property Serie As Integer
        Public Property Pedido As Integer
        Public Property TipDoc As String
        Public Property Documento As Integer
        Public Property IdCliente As String
        Public Property Origen As String = ""        ' "VENTA" o "GUIA" — motivador de inventario
        Public Property GuiaDocumento As Integer = 0 ' correlativo de la guía si ya se emitió
        Public Property PasosOverride As String = "" ' secuencia de pasos elegida por el operador en el form de atención; vacío = usar tbl_tipcomp
    End Class

    ''' <summary>Resultado por cada paso del flujo, para que la UI compruebe
    ''' qué pasó, qué falló y por qué.</summary>
    Public Class PasoResultado
        Public Property Paso As String
        Public Property Ok As Boolean
        Public Property Mensaje As String
    End Class

    Private Function Esc(valor As String) As String
        ' Escapes text that goes inside quoted SQL literals. A null value becomes an empty string.
        Return MySqlHelper.EscapeString(If(valor, ""))
    End Function

    ''' <summary>
    ''' Ejecuta el flujo de facturación de un pedido. Cada paso está envuelto
    ''' en su propio Try/Catch para que un fallo no deje la ejecución
    ''' silenciosamente a medias y el resultado por paso se puede comprobar en
    ''' la UI antes de decir "comprobante emitido".
    ''' </summary>
    ''' <param name="ctx">Datos del pedido ya conocidos por el llamador.
    ''' El campo <c>Origen</c> indica si es VENTA o GUIA (09) para el
    ''' movimiento de inventario.
    ''' <c>PasosOverride</c> permite pasar la secuencia elegida por el
    ''' operador en la pantalla de atención; si viene vacío, cae al flujo
    ''' por defecto de <c>tbl_tipcomp</c>.</param>
    ''' <returns>True si TODOS los pasos corrieron bien.</returns>
    Public Function EjecutarFlujoComprobante(ctx As FlujoCtx, ByRef resultados As List(Of PasoResultado)) As Boolean
        ' The caller's list is always replaced, never appended to.
        resultados = New List(Of PasoResultado)

        '==========================================================
        ' VALIDACIONES PREVIAS (bloquear antes de que algo se rompa)
        '==========================================================
        Dim nItems As Integer = 0
        Dim totalDetalle As Double = 0
        ' A failed parse leaves 0, so an unreadable count blocks the flow. Lines with quantity or
        ' price at or below zero are left out of both queries.
        Integer.TryParse(Conexion.BuscarDato(
            $"SELECT COUNT(*) FROM tbl_pedidod WHERE id_terminal={ctx.Serie} AND id_venta={ctx.Pedido} AND cantidad>0 AND precio>0", 0), nItems)
        Double.TryParse(Conexion.BuscarDato(
            $"SELECT IFNULL(SUM(cantidad*precio),0) FROM tbl_pedidod WHERE id_terminal={ctx.Serie} AND id_venta={ctx.Pedido} AND cantidad>0 AND precio>0", 0), totalDetalle)
        If nItems = 0 OrElse totalDetalle <= 0 Then
            resultados.Add(New PasoResultado With {
                .Paso = "VALIDACION", .Ok = False,
                .Mensaje = $"Pedido sin ítems válidos o con precios en 0 (items={nItems}, total_detalle={totalDetalle:F2})"})
            ' Returns before any step runs, and resultados then holds only the VALIDACION entry.
            Return False
        End If

        ' ---- Resolver los pasos a ejecutar ----
        Dim pasos = ctx.PasosOverride
        ' "Valor" = tipcomp.id. Traer también la columna tipdoc del encabezado.
        Dim idTipComp = Conexion.BuscarDato(
            $"SELECT IFNULL(tipdoc,'') FROM tbl_pedidoh WHERE id_terminal={ctx.Serie} AND id_venta={ctx.Pedido} LIMIT 1", 0)
        ' Order of precedence: the operator override, then the header tipdoc's row restricted to
        ' facturacion=2, then the ctx.TipDoc row, then the built-in list. The built-in list has no
        ' GUIA step.
        If String.IsNullOrWhiteSpace(pasos) Then
            ' 1) tipdoc emitible (facturacion=2) primero; luego heredado.
            If Not String.IsNullOrWhiteSpace(idTipComp) Then
                pasos = Conexion.BuscarDato(
                    $"SELECT IFNULL(pasos_flujo,'') FROM tbl_tipcomp WHERE id='{Esc(idTipComp)}' AND facturacion=2 LIMIT 1", 0)
            End If
            If String.IsNullOrWhiteSpace(pasos) Then pasos = Conexion.BuscarDato(
                $"SELECT IFNULL(pasos_flujo,'') FROM tbl_tipcomp WHERE id='{Esc(ctx.TipDoc)}' LIMIT 1", 0)
            If String.IsNullOrWhiteSpace(pasos) Then pasos = "COMPROBANTE,INVENTARIO,CUENTASXCOBRAR,PDF"
        End If

        ' Si el ctx no trajo TipDoc pero el documento heredado da con uno válido, úsalo.
        If String.IsNullOrWhiteSpace(ctx.TipDoc) AndAlso Not String.IsNullOrWhiteSpace(idTipComp) Then
            Dim tdEmit = Conexion.BuscarDato(
                $"SELECT IFNULL(td_comprobante,'') FROM tbl_tipcomp WHERE id='{Esc(idTipComp)}' AND facturacion=2 LIMIT 1", 0)
            If Not String.IsNullOrWhiteSpace(tdEmit) Then ctx.TipDoc = tdEmit
        End If

        '==========================================================
        ' REGLA DE NEGOCIO: GUÍA SOLO SI HAY BIENES QUE TRASLADAR
        '==========================================================
        Dim pasoGuia As Boolean = False
        ' The GUIA check runs before any step, so a services-only order fails before an invoice is
        ' issued. Names are trimmed and upper-cased the same way as in the execution loop.
        For Each p In pasos.ToUpperInvariant().Split(","c)
            If p.Trim() = "GUIA" Then
                pasoGuia = True
                Exit For
            End If
        Next
        If pasoGuia Then
            Dim nBienes As Integer = 0
            Integer.TryParse(Convert.ToString(Conexion.BuscarDato(
                "SELECT COUNT(*) FROM tbl_pedidod d " &
                "  JOIN tbl_articulos a ON a.id = d.id_articulo " &
                $" WHERE d.id_terminal={ctx.Serie} AND d.id_venta={ctx.Pedido} " &
                "    AND IFNULL(a.id_tipart,'') <> '91' AND IFNULL(d.Estado,1) <> 99", 0)), nBienes)
            If nBienes = 0 Then
                resultados.Add(New PasoResultado With {
                    .Paso = "GUIA", .Ok = False,
                    .Mensaje = "El pedido solo tiene servicios (sin bienes que trasladar): no corresponde guía de remisión. Emita solo la factura."})
                Return False
            End If
        End If

        '==========================================================
        ' EJECUCIÓN DE PASOS
        '==========================================================
        For Each paso In pasos.Split(","c)
            Dim p = paso.Trim().ToUpperInvariant()
            ' Empty entries, for example from ",," or a trailing comma, are skipped and leave no
            ' result.
            If p.Length = 0 Then Continue For
            Dim r As New PasoResultado With {.Paso = p, .Ok = False}
            Try
                Select Case p

                    Case "COMPROBANTE"
                        ' Documento is overwritten here. CUENTASXCOBRAR and PDF read it, so if
                        ' they are listed before COMPROBANTE they use the value the caller passed
                        ' in.
                        ctx.Documento = Conexion.ComprobantePedido(ctx.TipDoc, ctx.Serie, ctx.Pedido, 0)
                        If ctx.Documento <= 0 Then
                            r.Mensaje = "sp_pedidotofac_V2 no devolvió correlativo"
                            Exit Select
                        End If
                        r.Ok = True



                    Case "INVENTARIO"
                        ' Pedidos "diferida": el almacén se mueve recién cuando se les
                        ' emite la GUÍA, no con el comprobante. Aquí solo se omite.
                        Dim esDiferida As Integer = 0
                        Integer.TryParse(Conexion.BuscarDato(
                            $"SELECT IFNULL(fn_tipo_pedido_es_diferida(p.tipdoc),0) FROM tbl_pedidoh p WHERE p.id_terminal={ctx.Serie} AND p.id_venta={ctx.Pedido}", 0), esDiferida)
                        ' Only an exact 1 means deferred. A NULL result or a missing header row
                        ' parses to 0, so stock is moved.
                        If esDiferida = 1 Then
                            r.Mensaje = "Pedido diferida — inventario se moverá con la guía"
                            r.Ok = True
                            Exit Select
                        End If

                        Dim dsIHd As DataSet = BDTools.CargaDS(
                            $"SELECT IFNULL(id_almacen,0) a, IFNULL(id_condpago,0) c, IFNULL(id_moneda,0) m FROM tbl_pedidoh WHERE id_terminal={ctx.Serie} AND id_venta={ctx.Pedido}")
                        ' Exactly one header row is required. Zero or duplicate rows fail the
                        ' step.
                        If dsIHd Is Nothing OrElse dsIHd.Tables(0).Rows.Count <> 1 Then
                            r.Mensaje = "No se pudo leer almacén/condpago/moneda del pedido"
                            Exit Select
                        End If
                        Dim idAlmacenPed As Integer = CInt(dsIHd.Tables(0).Rows(0)("a"))
                        Dim idCondPago As Integer = CInt(dsIHd.Tables(0).Rows(0)("c"))
                        Dim idMoneda As Integer = CInt(dsIHd.Tables(0).Rows(0)("m"))
                        dsIHd.Dispose()

                        ' Resolver el Motivador que se manda al SP. Precedencia:
                        '   1. Campo ctx.Origen explícito ("VENTA" o "GUIA") → lo que diga el caller.
                        '   2. Si está vacío: si ya hay guía emitida (GuiaDocumento>0) o el
                        '      tipdoc del pedido es "09", va "GUIA"; si no, "VENTA".
                        Dim motivadorInv As String = ctx.Origen
                        ' An explicit Origen wins. Otherwise an issued guide or a "09" tipdoc
                        ' selects GUIA.
                        If String.IsNullOrWhiteSpace(motivadorInv) Then
                            If ctx.GuiaDocumento > 0 Then
                                motivadorInv = "GUIA"
                            ElseIf ctx.TipDoc = "09" Then
                                motivadorInv = "GUIA"
                            Else
                                motivadorInv = "VENTA"
                            End If
                        End If

                        ' With a GUIA motivator and a guide already issued, the movement refers to
                        ' the guide number, otherwise to the invoice. Example: TipDoc "01", Serie
                        ' 5, Documento 123 gives "01 005-000123". PadLeft never truncates, so
                        ' Serie 1234 stays four digits.
                        Dim CODCOMPsalida = If(motivadorInv = "GUIA" AndAlso ctx.GuiaDocumento > 0,
                                               ctx.GuiaDocumento, ctx.Documento)
                        ' Con motivador GUIA la referencia del movimiento lleva el tipdoc "09".
                        Dim tipdocDoc = If(motivadorInv = "GUIA", "09", ctx.TipDoc)
                        Dim ReferenciaComp As String = $"{tipdocDoc} {ctx.Serie.ToString.PadLeft(3, "0"c)}-{CODCOMPsalida.ToString.PadLeft(6, "0"c)}"
                        Try
                            DatabaseHelper.ExecuteNonQuery(
                                "CALL sp_inventario_salida_pedido(@ser, @ped, @alm, " &
                                "@cond, @mon, @mot, " &
                                "@ser2, @doc, @td)",
                                New MySqlParameter() {
                                    New MySqlParameter("@ser", ctx.Serie),
                                    New MySqlParameter("@ped", ctx.Pedido),
                                    New MySqlParameter("@alm", idAlmacenPed),
                                    New MySqlParameter("@cond", idCondPago),
                                    New MySqlParameter("@mon", idMoneda),
                                    New MySqlParameter("@mot", If(motivadorInv, "")),
                                    New MySqlParameter("@ser2", ctx.Serie),
                                    New MySqlParameter("@doc", CODCOMPsalida),
                                    New MySqlParameter("@td", If(tipdocDoc, ""))})
                        Catch ex As Exception
                            r.Mensaje = "El procedimiento de salida de inventario falló: " & ex.Message
                            EventLogHelper.LogError("FlujoPedido: sp_inventario_salida_pedido", ex, ReferenciaComp)
                        End Try

                        ' Verificación: no confiar sólo en "no tiró excepción".
                        Dim nInv As Integer = 0
                        ' This check runs even when the call above threw. The count alone decides
                        ' Ok, and a message set by the Catch stays on the result. The reference
                        ' must match Referencia1 exactly as the procedure writes it.
                        Integer.TryParse(Convert.ToString(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_inventah WHERE Referencia1 = '" & Esc(ReferenciaComp) & "'", 0)), nInv)
                        If nInv = 0 Then
                            r.Mensaje = $"No se generó el movimiento de inventario ({ReferenciaComp}). " &
                                        "El comprobante se emitió pero el almacén NO se descargó."
                            EventLogHelper.LogError("FlujoPedido: inventario sin movimiento",
                                                    New Exception(r.Mensaje), ReferenciaComp)
                            Exit Select
                        End If
                        r.Ok = True


                    Case "CUENTASXCOBRAR"
                        ' No result from the procedure is checked here. The step is Ok unless it
                        ' throws.
                        BDTools.UpdateRegistrosS($"CALL sp_Cuentasxcobrar({ctx.Serie}, {ctx.Documento}, '{Esc(ctx.TipDoc)}');")
                        r.Ok = True


                    Case "PDF"
                        Dim RutaCarpetaDoc As String = Invocador.Creararchivo(ctx.IdCliente, "Documentos", "")
                        Dim rutaPdf = PDFInvocador.PdfFacturas(ctx.TipDoc, ctx.Serie, ctx.Documento, RutaCarpetaDoc, True)
                        ' The path must point to a file that exists on disk. A returned name alone
                        ' does not count.
                        If String.IsNullOrWhiteSpace(rutaPdf) OrElse Not System.IO.File.Exists(rutaPdf) Then
                            r.Mensaje = "No se generó el PDF del comprobante. La venta quedó emitida; reimprima desde el registro de ventas."
                            Exit Select
                        End If
                        r.Ok = True

                    Case "GUIA"
                        ' Regla de negocio: solo corresponde guía si el documento
                        ' traslada *bienes*. Si son solo servicios, no se emite.
                        Dim nBienes As Integer = 0
                        Integer.TryParse(Convert.ToString(Conexion.BuscarDato(
                            "SELECT COUNT(*) FROM tbl_pedidod d " &
                            "  JOIN tbl_articulos a ON a.id = d.id_articulo " &
                            $" WHERE d.id_terminal={ctx.Serie} AND d.id_venta={ctx.Pedido} " &
                            "    AND IFNULL(a.id_tipart,'') <> '91' AND IFNULL(d.Estado,1) <> 99", 0)), nBienes)
                        If nBienes = 0 Then
                            r.Mensaje = "El documento solo tiene servicios (sin bienes que trasladar): no corresponde emitir guía de remisión."
                            Exit Select
                        End If

                        ' Emisión de la guía vinculada al pedido.
                        Dim ds As DataSet = BDTools.CargaDS($"CALL sp_pedidotoguia({ctx.Serie}, {ctx.Pedido});")
                        ' A correlative is accepted only when exactly one row comes back.
                        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                            ' The guide number is written back into ctx, so an INVENTARIO step
                            ' listed after GUIA refers to the guide instead of the invoice. The
                            ' order of names in pasos therefore decides which document the stock
                            ' movement cites.
                            ctx.GuiaDocumento = CInt(ds.Tables(0).Rows(0)(0))
                            ds.Dispose()
                        Else
                            ds?.Dispose()
                            r.Mensaje = "sp_pedidotoguia no devolvió correlativo"
                            Exit Select
                        End If

                        ' XML firmado de la guía. Tipdoc fijo "09".
                        Try
                            Dim RutaCarpetaDocG As String = Invocador.Creararchivo(ctx.IdCliente, "Documentos", "")
                            Dim xmlGuiaOk As Boolean = Invocador.MakeFileXMLSignPrint("09", ctx.Serie, ctx.GuiaDocumento, RutaCarpetaDocG, False)
                            If Not xmlGuiaOk Then
                                EventLogHelper.LogError("FlujoPedido.GUIA: la firma NO produjo el .zip (guía sin firmar)", New Exception("MakeFileXMLSignPrint devolvió False"), $"ser={ctx.Serie} guia={ctx.GuiaDocumento}")
                                r.Mensaje = $"Guía {ctx.GuiaDocumento} creada pero SIN FIRMAR. Regenérala en el Monitor de Guías antes de enviarla a SUNAT."
                            End If
                        Catch exG As Exception
                            EventLogHelper.LogError("FlujoPedido.GUIA: error al generar XML guía", exG, $"ser={ctx.Serie} guia={ctx.GuiaDocumento}")
                            r.Mensaje = $"Guía {ctx.GuiaDocumento} creada en BD, pero falló el XML: {exG.Message}"
                        End Try
                        ' The guide row already exists once sp_pedidotoguia answered, so the step
                        ' counts as Ok even when signing failed or threw; only Mensaje carries the
                        ' unsigned-guide warning.
                        r.Ok = True

                    Case Else
                        ' Paso que hoy no tiene función clara (p.ej. OC): se anota
                        ' pero sin bloquear la emisión.
                        r.Mensaje = $"Paso desconocido '{p}' — se ignora"
                        r.Ok = True
                End Select
            Catch ex As Exception
                ' Any exception inside a step marks it failed and logs it with the order context.
                r.Mensaje = ex.Message
                EventLogHelper.LogError($"FlujoPedido.{p}", ex, $"td={ctx.TipDoc} ser={ctx.Serie} ped={ctx.Pedido} doc={ctx.Documento}")
            End Try


            resultados.Add(r)
            ' The flow stops at the first step whose Ok is False, so later steps never run, while
            ' steps already done stay applied with nothing here undoing them.
            If Not r.Ok Then Return False
        Next

        ' True only when every listed step ended Ok. A list of nothing but commas also reaches
        ' here, with no results.
        Return True
    End Function

End Module
