Imports MySql.Data.MySqlClient

''' <summary>
''' Controla la información de entrega de los pedidos de DELIVERY.
''' Un pedido de delivery es aquél cuyo sector (area de la mesa)
''' tiene marcado "Delivery" (tbl_areas.es_delivery = 1).
'''
''' La captura de datos usa el modal (frmEntregaDelivery) y obliga a registrar
''' la entrega CON TODOS LOS DATOS antes de emitir el comprobante
''' (AsegurarEntregaParaEmision).
'''
''' Tabla tbl_pedidoentrega: UNA fila por venta de delivery (id_terminal+id_venta).
'''
''' Los procedimientos llevan try/catch + EventLogHelper.LogError.
''' </summary>
Friend Module DeliveryEntrega

    ''' <summary>True si el pedido corresponde a un sector marcado como DELIVERY.</summary>
    Public Function EsDelivery(idTerminal As Integer, idVenta As Integer) As Boolean
        ' Non-positive ids count as "not delivery" and skip the query.
        If idTerminal <= 0 OrElse idVenta <= 0 Then Return False
        Try
            ' MAX makes the sale delivery if any of its linked tables sits in a delivery area. No
            ' linked rows give NULL, which IFNULL turns into 0.
            Dim obj = DatabaseHelper.ExecuteScalar(
                "SELECT IFNULL(MAX(a.es_delivery),0) " &
                "FROM tbl_pedidomesa pm " &
                " INNER JOIN tbl_mesas m ON m.id=pm.id_mesa " &
                " INNER JOIN tbl_areas a ON a.id=m.id_area " &
                " WHERE pm.id_terminal=@t AND pm.id_venta=@v",
                New MySqlParameter("@t", idTerminal), New MySqlParameter("@v", idVenta))
            Return (obj IsNot Nothing AndAlso Convert.ToInt32(obj) > 0)
        Catch ex As Exception
            ' A missing table or column counts as "not delivery" and is not logged, so a database
            ' without these columns never reaches the delivery gate.
            If Not EsErrorEsquemaFaltante(ex) Then
                EventLogHelper.LogError("DeliveryEntrega.EsDelivery", ex, $"t={idTerminal} v={idVenta}")
            End If
            Return False
        End Try
    End Function

    ''' <summary>True si la entrega está COMPLETA (teléfono, dirección y distrito).</summary>
    Public Function EntregaCompleta(idTerminal As Integer, idVenta As Integer) As Boolean
        If idTerminal <= 0 OrElse idVenta <= 0 Then Return False
        Try
            ' Blank or whitespace-only values count as empty, and all three must be filled in the
            ' same row.
            Dim obj = DatabaseHelper.ExecuteScalar(
                "SELECT COUNT(*) FROM tbl_pedidoentrega " &
                " WHERE id_terminal=@t AND id_venta=@v " &
                "   AND IFNULL(TRIM(Direccion),'')<>'' AND IFNULL(TRIM(Distrito),'')<>'' " &
                "   AND IFNULL(TRIM(Telefono),'')<>''",
                New MySqlParameter("@t", idTerminal), New MySqlParameter("@v", idVenta))
            Return (obj IsNot Nothing AndAlso Convert.ToInt32(obj) > 0)
        Catch ex As Exception
            ' A missing table or column counts as complete, so emission is not blocked on a
            ' database without tbl_pedidoentrega.
            If EsErrorEsquemaFaltante(ex) Then Return True
            EventLogHelper.LogError("DeliveryEntrega.EntregaCompleta", ex, $"t={idTerminal} v={idVenta}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gate de la emisión: si es delivery, exige entrega completa. Si falta,
    ''' abre el modal frmEntregaDelivery; re-valida al cerrarlo y devuelve True solo
    ''' si quedó completa. Devuelve False → el caller cancela la emisión.
    ''' </summary>
    Public Function AsegurarEntregaParaEmision(idTerminal As Integer, idVenta As Integer) As Boolean
        ' Non-delivery sales return here, before any entrega query or modal is opened.
        If Not EsDelivery(idTerminal, idVenta) Then Return True
        If EntregaCompleta(idTerminal, idVenta) Then Return True

        ' A failure opening the modal is only logged. The re-check below still decides the result.
        Try
            Using dlg As New frmEntregaDelivery(idTerminal, idVenta, "")
                dlg.ShowDialog()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("DeliveryEntrega.AsegurarEntregaParaEmision.modal", ex,
                                    $"t={idTerminal} v={idVenta}")
        End Try

        ' The saved row decides, not the dialog result, because only what reached the database
        ' counts.
        If EntregaCompleta(idTerminal, idVenta) Then Return True
        ' If the warning cannot be shown, emission is still refused.
        Try
            MessageBox.Show("Este pedido es de DELIVERY: registra la dirección de entrega " &
                            "(teléfono, dirección y distrito) para poder emitir el comprobante.",
                            "Falta la dirección de entrega", MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' 1146 and 1054 are MySQL's "table doesn't exist" and "unknown column" codes. The match is on
    ''' message text, so any message containing either digit run counts. Nothing gives False.
    ''' </summary>
    Private Function EsErrorEsquemaFaltante(ex As Exception) As Boolean
        Dim m As String = If(ex Is Nothing, "", ex.Message)
        Return m.Contains("1146") OrElse m.Contains("1054")
    End Function

    ' ══════════════════════════════════════════════════════════════════
    '   PREFILL DEL MODAL DESDE TELEFONO
    '   Para delivery el teléfono es la clave de entrada: si el teléfono
    '   ha sido delivery antes se prefill el resto del modal
    '   (nombre/dirección/distrito/ref/geo). Si el teléfono es cliente
    '   registrado, se prefill nombre/dirección.
    '
    '   REGISTRO COMO CLIENTE: el teléfono se registra/actualiza como
    '   cliente en tbl_clientes (columna telefono_norm).
    ' ══════════════════════════════════════════════════════════════════

    ''' <summary>DTO de prefill para el modal de delivery.</summary>
    Public Class PrefillEntrega
        Public Nombre As String = ""
        Public Direccion As String = ""
        Public Distrito As String = ""
        Public Referencia As String = ""
        Public Lat As Double = 0
        Public Lng As Double = 0
    End Class

    ''' <summary>Normaliza a SÓLO DÍGITOS y recorta al final (últimos 9) para el ancla
    ''' telefono_norm. Absorbe prefijos de país, guiones y espacios.</summary>
    Public Function NormalizarTelefono(ByVal s As String) As String
        ' Nothing or "" gives "", and so does input with no digits.
        If String.IsNullOrEmpty(s) Then Return ""
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In s
            If Char.IsDigit(ch) Then sb.Append(ch)
        Next
        Dim t As String = sb.ToString()
        ' Only the last 9 digits are kept, so a country prefix drops: "+51 987-654-321" →
        ' "51987654321" → "987654321". Shorter results are returned whole.
        If t.Length > 9 Then t = t.Substring(t.Length - 9)
        Return t
    End Function

    ''' <summary>Busca prefill para el modal de delivery dado un teléfono.
    ''' Orden: 1) última entrega de este teléfono (últimos 9 dígitos),
    ''' 2) tbl_clientes si el teléfono es cliente registrado. Devuelve Nothing si no hay nada.
    ''' Tolerante a esquema de BD desactualizado (error 1054/1146) → Nothing sin log.</summary>
    Public Function PrefillPorTelefono(ByVal telefono As String) As PrefillEntrega
        Dim key As String = NormalizarTelefono(telefono)
        ' Fewer than 6 digits is too short to key a lookup, so no query is made.
        If key.Length < 6 Then Return Nothing
        ' 1) entrega previa de este teléfono
        Try
            ' The SQL repeats NormalizarTelefono (digits only, last 9), so stored numbers in any
            ' format match the key. Only rows with a non-blank address qualify. The highest
            ' id_venta wins, and its Distrito may still be empty.
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT IFNULL(Nombres,'') Nombres, IFNULL(Direccion,'') Direccion, " &
                "IFNULL(Distrito,'') Distrito, IFNULL(referencia,'') referencia, " &
                "       IFNULL(lat,0) lat, IFNULL(lng,0) lng " &
                "  FROM tbl_pedidoentrega " &
                " WHERE RIGHT(REGEXP_REPLACE(IFNULL(Telefono,''),'[^0-9]',''),9)=@n " &
                "AND IFNULL(TRIM(Direccion),'')<>'' " &
                " ORDER BY id_venta DESC, id_terminal DESC LIMIT 1",
                New MySqlParameter("@n", key))
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim r As DataRow = dt.Rows(0)
                Return New PrefillEntrega With {
                    .Nombre = r("Nombres").ToString(),
                    .Direccion = r("Direccion").ToString(),
                    .Distrito = r("Distrito").ToString(),
                    .Referencia = r("referencia").ToString(),
                    .Lat = Convert.ToDouble(r("lat")),
                    .Lng = Convert.ToDouble(r("lng"))
                }
            End If
        Catch ex As Exception
            ' A failure here falls through to the client lookup instead of returning.
            If Not EsErrorEsquemaFaltante(ex) Then EventLogHelper.LogError("DeliveryEntrega.PrefillPorTelefono.entrega", ex, key)
        End Try
        ' 2) es CLIENTE registrado (tbl_clientes.telefono_norm).
        ' Prioriza NO-CEL: si el teléfono quedó ligado a varios clientes (uno CEL
        ' y uno con documento) gana el que tiene documento.
        Try
            ' (RUC LIKE 'CEL%') is 0 for document clients, so they sort first. Ties go to the
            ' higher Estado.
            Dim dt2 = DatabaseHelper.ExecuteQuery(
                "SELECT Nombre, IFNULL(Direccion,'') Direccion FROM tbl_clientes " &
                " WHERE telefono_norm=@n " &
                "ORDER BY (RUC LIKE 'CEL%') ASC, Estado DESC LIMIT 1",
                New MySqlParameter("@n", key))
            If dt2 IsNot Nothing AndAlso dt2.Rows.Count > 0 Then
                Dim r As DataRow = dt2.Rows(0)
                ' A client prefill carries only name and address. District and reference stay "",
                ' and the coordinates stay 0.
                Return New PrefillEntrega With {
                    .Nombre = r("Nombre").ToString(),
                    .Direccion = r("Direccion").ToString()
                }
            End If
        Catch ex As Exception
            If Not EsErrorEsquemaFaltante(ex) Then EventLogHelper.LogError("DeliveryEntrega.PrefillPorTelefono.cliente", ex, key)
        End Try
        Return Nothing
    End Function

    ''' <summary>Resuelve el RUC final del cliente para el pedido.
    ''' REGLA DE ENLACE por DOCUMENTO Y CELULAR (compara SÓLO dígitos):
    '''   - Si trae doc de 8 dígitos (DNI) o 11 (RUC) → ese DOCUMENTO ancla el cliente:
    '''     si no existe se crea con el teléfono, y si ya existe se completan los
    '''     datos vacíos y se ENLAZA el teléfono si no tenía. Se devuelve el doc.
    '''   - Si NO trae documento (o falla el registro) → se delega en
    '''     RegistrarClienteDelivery (cliente anclado al CEL).</summary>
    Public Function ResolverClienteParaPedido(ByVal documento As String, ByVal telefono As String,
                                              ByVal nombre As String, ByVal direccion As String) As String
        ' Only digits count: "12.345.678" becomes "12345678", 8 digits, so it takes the document
        ' path.
        Dim d As String = System.Text.RegularExpressions.Regex.Replace(If(documento, ""), "[^0-9]", "")
        If d.Length = 8 OrElse d.Length = 11 Then
            Try
                ' tipdoc: RUC si 11 dígitos; si no, DNI
                Dim td As String = If(d.Length = 11, "6", "1")
                ' A blank name defaults to the document digits.
                Dim nom As String = If(String.IsNullOrWhiteSpace(nombre), d, nombre.Trim().ToUpper())
                ' On this path norm may be empty or shorter than 6. The update below stores it
                ' only when it is non-empty.
                Dim norm As String = NormalizarTelefono(telefono)
                ' Alta con el DOCUMENTO como ancla, id_condpago 1 y la lista de precios
                ' MASTER activa. Si el doc ya existe, sólo completa lo vacío.
                DatabaseHelper.ExecuteNonQuery(
                    "INSERT INTO tbl_clientes (id_tipdoc, Nombre, Direccion, RUC, id_ubigeo, " &
                    "email, Telefonos, id_condpago, id_listaprecios, proveedor, telefono_norm) " &
                    "VALUES (@td, @nom, @dir, @ruc, '1', '', @tel, 1, " &
                    "(SELECT ID FROM tbl_listapreciosh WHERE ESTADO=1 AND ID_MASTER=1), 0, @norm) " &
                    "ON DUPLICATE KEY UPDATE " &
                    "  Nombre=IF(IFNULL(TRIM(Nombre),'')='', VALUES(Nombre), Nombre), " &
                    "  Direccion=IF(IFNULL(TRIM(Direccion),'')='', VALUES(Direccion), Direccion), " &
                    "  Telefonos=IF(IFNULL(TRIM(Telefonos),'')='', VALUES(Telefonos), Telefonos), " &
                    "  telefono_norm=IF(IFNULL(telefono_norm,'')='' AND VALUES(telefono_norm)<>'', " &
                    "VALUES(telefono_norm), telefono_norm)",
                    New MySqlParameter("@td", td),
                    New MySqlParameter("@nom", nom),
                    New MySqlParameter("@dir", If(direccion, "").Trim().ToUpper()),
                    New MySqlParameter("@ruc", d),
                    New MySqlParameter("@tel", If(telefono, "").Trim()),
                    New MySqlParameter("@norm", norm))
                ' On a key collision only blank fields are filled, and telefono_norm is set only
                ' if it was empty. An existing client's data and linked phone are kept, and the
                ' document is returned either way.
                Return d
            Catch ex2 As Exception
                ' Any failure here, including a price-list subquery that returns more than one
                ' row, falls back to the CEL path below.
                EventLogHelper.LogError("DeliveryEntrega.ResolverClienteParaPedido.doc", ex2, d)
            End Try
        End If
        ' Sin documento: va al cliente anclado al CEL.
        Return RegistrarClienteDelivery(telefono, nombre, direccion)
    End Function

    ''' <summary>Registra por CELULAR a los clientes que NO tienen documento:
    ''' actualiza si ya estaba por CEL, inserta si es nuevo. Si el teléfono YA
    ''' pertenece a un cliente con documento, NO crea un duplicado CEL y devuelve
    ''' su documento para anclar la venta a él.
    ''' Devuelve el RUC del cliente (CEL#### o su documento si enlazó).</summary>
    Public Function RegistrarClienteDelivery(ByVal telefono As String,
                                             ByVal nombre As String, ByVal direccion As String) As String
        Dim norm As String = NormalizarTelefono(telefono)
        ' Under 6 digits no client is created and the caller gets an empty RUC.
        If norm.Length < 6 Then Return ""
        Try
            ' Si el CELULAR ya está enlazado a un cliente CON DOCUMENTO, le pertenece:
            ' se devuelve su documento como dueño de esta venta.
            Dim dChip = DatabaseHelper.ExecuteScalar(
                "SELECT RUC FROM tbl_clientes WHERE telefono_norm=@n AND RUC NOT LIKE 'CEL%' LIMIT 1",
                New MySqlParameter("@n", norm))
            ' A phone already linked to a document client belongs to that client, so no CEL
            ' duplicate is created.
            If dChip IsNot Nothing AndAlso Not IsDBNull(dChip) _
                    AndAlso Convert.ToString(dChip).Trim().Length > 0 Then
                Return Convert.ToString(dChip).Trim()
            End If
            ' For example "CEL987654321". The normalized phone is the anchor, so any format of the
            ' same number reaches the same row.
            Dim ruc As String = "CEL" & norm
            Dim nom As String = If(String.IsNullOrWhiteSpace(nombre), norm, nombre.Trim().ToUpper())
            ' Unlike the document path, a collision overwrites name, address and phones, so the
            ' latest capture wins. telefono is non-null here because norm has at least 6 digits.
            DatabaseHelper.ExecuteNonQuery(
                "INSERT INTO tbl_clientes (id_tipdoc, Nombre, Direccion, RUC, id_ubigeo, " &
                "email, Telefonos, id_condpago, id_listaprecios, proveedor, telefono_norm) " &
                "VALUES ('0', @nom, @dir, @ruc, '1', '', @tel, 1, " &
                "(SELECT ID FROM tbl_listapreciosh WHERE ESTADO=1 AND ID_MASTER=1), 0, @norm) " &
                "ON DUPLICATE KEY UPDATE " &
                "Nombre=VALUES(Nombre), Direccion=VALUES(Direccion), " &
                "Telefonos=VALUES(Telefonos), telefono_norm=VALUES(telefono_norm)",
                New MySqlParameter("@nom", nom),
                New MySqlParameter("@dir", If(direccion, "").Trim().ToUpper()),
                New MySqlParameter("@ruc", ruc),
                New MySqlParameter("@tel", telefono.Trim()),
                New MySqlParameter("@norm", norm))
            Return ruc
        Catch ex As Exception
            EventLogHelper.LogError("DeliveryEntrega.RegistrarClienteDelivery", ex, norm)
            ' Returns "" on failure, the same as for a too-short phone.
            Return ""
        End Try
    End Function

    ''' <summary>Prefill automático de tbl_pedidoentrega para una venta:
    ''' si la venta es de un sector DELIVERY y aún no tiene entrega completa,
    ''' intenta poblar Nombres/Telefono/Direccion/Distrito/ref/geo desde:
    '''   (a) el teléfono del cliente (PrefillPorTelefono), o
    '''   (b) el RUC/DNI del cliente en tbl_clientes.
    ''' Sólo toca columnas vacías (nunca pisa una captura manual).
    ''' Falla silenciosa (sólo log).</summary>
    Public Sub PrefijarEntregaDesdeCliente(ByVal idTerminal As Integer, ByVal idVenta As Integer,
                                           ByVal docCliente As String)
        Try
            If idTerminal <= 0 OrElse idVenta <= 0 Then Return
            If Not EsDelivery(idTerminal, idVenta) Then Return
            ' Estado actual de la fila de entrega (puede no existir aún).
            Dim nombre As String = "", telefono As String = "", direccion As String = "",
                distrito As String = "", referencia As String = ""
            Dim latV As Double = 0, lngV As Double = 0
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT IFNULL(TRIM(Nombres),'') Nombres, IFNULL(TRIM(Telefono),'') Telefono, " &
                "       IFNULL(TRIM(Direccion),'') Direccion, IFNULL(TRIM(Distrito),'') Distrito, " &
                "       IFNULL(TRIM(referencia),'') referencia, IFNULL(lat,0) lat, IFNULL(lng,0) lng " &
                "  FROM tbl_pedidoentrega WHERE id_terminal=@t AND id_venta=@v",
                New MySqlParameter("@t", idTerminal), New MySqlParameter("@v", idVenta))
            ' With no row yet, every field stays "" and the coordinates stay 0.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim r As DataRow = dt.Rows(0)
                nombre = r("Nombres").ToString() : telefono = r("Telefono").ToString()
                direccion = r("Direccion").ToString() : distrito = r("Distrito").ToString()
                referencia = r("referencia").ToString()
                latV = Convert.ToDouble(r("lat")) : lngV = Convert.ToDouble(r("lng"))
            End If
            ' Si ya hay teléfono + dirección + distrito, NO hay nada que ganar.
            If telefono.Length > 0 AndAlso direccion.Length > 0 AndAlso distrito.Length > 0 Then Return
            Dim docCliN As String = If(docCliente, "").Trim()
            Dim docSoloDig As String = System.Text.RegularExpressions.Regex.Replace(docCliN, "[^0-9]", "")
            ' Cliente por CEL: documento CELxxxxxxxxx → el TELÉFONO es el ID.
            ' Cliente con DNI/RUC: se toma su telefono_norm.
            Dim telParaPrefill As String = ""
            ' CEL clients carry the phone in the document: "CEL987654321" → "987654321".
            If docCliN.StartsWith("CEL", StringComparison.OrdinalIgnoreCase) Then
                telParaPrefill = NormalizarTelefono(docCliN.Substring(3))
            ElseIf docSoloDig.Length = 8 OrElse docSoloDig.Length = 11 Then
                ' Rows whose RUC equals a tbl_mesas id are excluded. A client with no linked phone
                ' yields "", so no phone prefill happens.
                Dim dTel = DatabaseHelper.ExecuteScalar(
                    "SELECT IFNULL(telefono_norm,'') FROM tbl_clientes " &
                    "WHERE RUC=@r AND RUC NOT IN (SELECT id FROM tbl_mesas) LIMIT 1",
                    New MySqlParameter("@r", docSoloDig))
                telParaPrefill = If(dTel Is Nothing OrElse IsDBNull(dTel), "",
                                    Convert.ToString(dTel).Trim())
            End If
            ' (a) Hay teléfono: intentar prefill por teléfono
            '     (entrega previa o cliente registrado).
            Dim pf As PrefillEntrega = Nothing
            ' Under 6 digits neither a prefill nor the phone is taken.
            If telParaPrefill.Length >= 6 Then
                pf = PrefillPorTelefono(telParaPrefill)
                If pf IsNot Nothing Then
                    ' Only blank fields are taken, so manual entries survive.
                    If nombre.Length = 0 Then nombre = pf.Nombre
                    If direccion.Length = 0 Then direccion = pf.Direccion
                    If distrito.Length = 0 Then distrito = pf.Distrito
                    If referencia.Length = 0 Then referencia = pf.Referencia
                    ' Coordinates move as a pair, and only when both are still 0.
                    If latV = 0 AndAlso lngV = 0 Then
                        latV = pf.Lat
                        lngV = pf.Lng
                    End If
                End If
                ' The phone is filled even when no prefill was found.
                If telefono.Length = 0 Then telefono = telParaPrefill
            End If
            ' (b) Cliente con RUC/DNI: SELECT directo a tbl_clientes para
            '     nombre+dirección que no salieron del prefill por teléfono.
            If (docSoloDig.Length = 8 OrElse docSoloDig.Length = 11) _
               AndAlso (nombre.Length = 0 OrElse direccion.Length = 0) Then
                ' Step (b) never supplies district, reference or coordinates.
                Dim dt2 = DatabaseHelper.ExecuteQuery(
                    "SELECT IFNULL(Nombre,'') Nombre, IFNULL(Direccion,'') Direccion FROM tbl_clientes " &
                    " WHERE RUC=@r AND RUC NOT IN (SELECT id FROM tbl_mesas) LIMIT 1",
                    New MySqlParameter("@r", docSoloDig))
                If dt2 IsNot Nothing AndAlso dt2.Rows.Count > 0 Then
                    If nombre.Length = 0 Then nombre = dt2.Rows(0)("Nombre").ToString().Trim()
                    If direccion.Length = 0 Then direccion = dt2.Rows(0)("Direccion").ToString().Trim()
                End If
            End If
            ' Si nada que persistir, salir sin tocar la fila (no crear fila vacía).
            If nombre.Length = 0 AndAlso direccion.Length = 0 AndAlso telefono.Length = 0 Then Return
            ' Geo is stored only when both coordinates are non-zero. Otherwise lat, lng and
            ' geo_fuente are sent as NULL.
            Dim hayGeo As Boolean = (latV <> 0 AndAlso lngV <> 0)
            ' Each column keeps its existing non-blank value. geo_fuente comes before lat because
            ' MySQL applies these assignments left to right, so its test still sees the old lat.
            DatabaseHelper.ExecuteNonQuery(
                "INSERT INTO tbl_pedidoentrega " &
                "(id_terminal,id_venta,Nombres,Telefono,Direccion,Distrito,referencia,lat,lng,geo_fuente) " &
                "VALUES (@t,@v,@nom,@tel,@dir,@dis,@ref,@lat,@lng,@geo) " &
                "ON DUPLICATE KEY UPDATE " &
                "  Nombres=IF(IFNULL(TRIM(Nombres),'')='', VALUES(Nombres), Nombres), " &
                "  Telefono=IF(IFNULL(TRIM(Telefono),'')='', VALUES(Telefono), Telefono), " &
                "  Direccion=IF(IFNULL(TRIM(Direccion),'')='', VALUES(Direccion), Direccion), " &
                "  Distrito=IF(IFNULL(TRIM(Distrito),'')='', VALUES(Distrito), Distrito), " &
                "  referencia=IF(IFNULL(TRIM(referencia),'')='', VALUES(referencia), referencia), " &
                "  geo_fuente=IF(IFNULL(lat,0)=0, VALUES(geo_fuente), geo_fuente), " &
                "  lat=IF(IFNULL(lat,0)=0, VALUES(lat), lat), lng=IF(IFNULL(lng,0)=0, VALUES(lng), lng)",
                New MySqlParameter("@t", idTerminal), New MySqlParameter("@v", idVenta),
                New MySqlParameter("@nom", nombre), New MySqlParameter("@tel", telefono),
                New MySqlParameter("@dir", direccion), New MySqlParameter("@dis", distrito),
                New MySqlParameter("@ref", referencia),
                New MySqlParameter("@lat", If(hayGeo, CType(latV, Object), DBNull.Value)),
                New MySqlParameter("@lng", If(hayGeo, CType(lngV, Object), DBNull.Value)),
                New MySqlParameter("@geo", If(hayGeo, CType("cliente", Object), DBNull.Value)))
        Catch ex As Exception
            ' Logging is wrapped too, so this Sub never throws.
            If Not EsErrorEsquemaFaltante(ex) Then
                Try
                    EventLogHelper.LogError("DeliveryEntrega.PrefijarEntregaDesdeCliente", ex,
                                            $"t={idTerminal} v={idVenta} doc={docCliente}")
                Catch
                End Try
            End If
        End Try
    End Sub

End Module
