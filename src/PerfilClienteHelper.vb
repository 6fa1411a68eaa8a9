Imports MySql.Data.MySqlClient

''' <summary>
''' Toque humano · reconocimiento del cliente frecuente.
''' Consulta el historial de pedidos del RUC (tbl_pedidoh) excluyendo el pedido
''' actual y lo clasifica en: nuevo / recurrente / frecuente / regresa.
''' Default siempre SEGURO para nuevo: ante cualquier duda -> "Cliente nuevo",
''' nunca se invita a creer que un cliente nuevo ya estuvo antes. Ante estado
''' desconocido (error de BD) no se afirma absolutamente nada.
''' </summary>
Public Module PerfilClienteHelper

    ''' <summary>Ventana (días) a partir de la cual un cliente "regresa".</summary>
    Private Const DIAS_PARA_CONSIDERAR_QUE_REGRESA As Integer = 180
    ''' <summary>Pedidos previos para considerarlo "cliente frecuente".</summary>
    Private Const PEDIDOS_PARA_SER_FRECUENTE As Integer = 5

    ''' <summary>RUC genérico de consumidor final / "Varios". Para este RUC no se
    ''' clasifica al cliente y se devuelve un estado vacío.</summary>
    Public Const CLIENTE_VARIOS As String = "99999999"

    ''' <summary>Estado del cliente.</summary>
    Public Class EstadoCliente
        ''' <summary>"CLIENTE NUEVO" / "CLIENTE RECURRENTE · 3 pedidos" / ...</summary>
        Public Property Etiqueta As String = ""
        ''' <summary>Tipo de cliente.</summary>
        Public Property Tipo As String = ""   ' "nuevo" | "recurrente" | "frecuente" | "regresa"
        ''' <summary>Pedidos previos.</summary>
        Public Property PedidosPrevios As Integer = 0
        ''' <summary>Días desde el último pedido.</summary>
        Public Property DiasDesdeUltimo As Integer = -1
        ''' <summary>Es frecuente.</summary>
        Public Property EsFrecuente As Boolean = False

        ''' <summary>Meses desde el último pedido (sólo informativo, para "regresa").</summary>
        Public ReadOnly Property MesesDesdeUltimo As Integer
            Get
                If DiasDesdeUltimo < 0 Then Return 0
                ' Months are counted as 30 days and rounded down, so 200 days gives 6 and 179 days
                ' gives 5.
                Return CInt(Math.Floor(DiasDesdeUltimo / 30))
            End Get
        End Property

        ''' <summary>Mensaje cálido opcional para el comprobante/chat. Vacío si no
        ''' hay algo bonito que decir (estado desconocido).</summary>
        Public ReadOnly Property Saludo As String
            Get
                Select Case Tipo
                    Case "nuevo" : Return "¡Bienvenido! Este es su primer pedido con nosotros."
                    Case "regresa" : Return $"¡Qué gusto tenerlo de vuelta! Su pedido anterior fue hace {MesesDesdeUltimo} meses."
                    ' The current order is added to the previous ones, so 5 previous orders
                    ' produce "N.° 6".
                    Case "frecuente" : Return $"Gracias por su preferencia: este es su pedido N.° {PedidosPrevios + 1} con nosotros."
                    Case "recurrente" : Return "Gracias por su preferencia."
                    ' An empty Tipo, as returned for "Varios", an empty RUC or a database error,
                    ' produces no greeting.
                    Case Else : Return ""
                End Select
            End Get
        End Property

        ''' <summary>Color semáforo discreto para mostrar en el área de trabajo.</summary>
        Public ReadOnly Property ColorHtml As String
            Get
                Select Case Tipo
                    Case "nuevo" : Return "#2e7d32"       ' verde
                    Case "regresa" : Return "#e65100"      ' naranja
                    Case "frecuente" : Return "#1565c0"    ' azul
                    Case Else : Return "#607d8b"           ' gris (recurrente / desconocido)
                End Select
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Determina el estado del cliente para un RUC dado, contando sus pedidos
    ''' PREVIOS (excluyendo el de la terminal/venta actual).
    ''' Default a "nuevo": sólo se asevera "recurrente/frecuente" habiendo
    ''' historial real en BD. Ante estado desconocido (RUC vacío, "Varios" o
    ''' error de BD) retorna un estado vacío y el llamador NO debe exhibir nada
    ''' sobre el cliente.
    ''' </summary>
    Public Function ObtenerEstadoCliente(ruc As String, terminalActual As Integer, ventaActual As Integer) As EstadoCliente
        Dim estado As New EstadoCliente()
        Try
            Dim rucLimpio = (If(ruc, "")).Replace("'", "").Replace("\", "").Trim()
            If rucLimpio.Length = 0 OrElse rucLimpio = CLIENTE_VARIOS Then
                ' Sin cliente real identificable: neutro (no se exhibe nada).
                Return estado
            End If
            ' With no earlier orders MAX is NULL and the day count comes back as -1. Orders with
            ' estado 99 are not counted. The current terminal and sale pair is excluded so the
            ' order being rung up never counts as its own history.
            Using ds = BDTools.CargaDS(
                "SELECT " &
                "COUNT(*) tot, " &
                "IFNULL(DATEDIFF(CURRENT_DATE, MAX(FechaHora)), -1) dias " &
                "  FROM tbl_pedidoh WHERE id_cliente = '" & rucLimpio &
                "' AND estado <> 99 " &
                "   AND NOT (id_terminal = " & terminalActual & " AND id_venta = " & ventaActual & ")")
                If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then
                    ' Sin datos suficientes => neutro (no se asume nada).
                    Return estado
                End If
                ' Val gives 0 for text that does not start with a number, and a count of 0
                ' classifies as "nuevo".
                Dim totalPrevios As Integer = CInt(Val(ds.Tables(0).Rows(0)("tot").ToString()))
                Dim diasUltimo As Integer = CInt(Val(ds.Tables(0).Rows(0)("dias").ToString()))

                Clasificar(estado, totalPrevios, diasUltimo)
            End Using
        Catch ex As Exception
            ' Ante error de BD se retorna un estado neutro que NO debe ser
            ' mostrado (ColorHtml = gris desconocido, Etiqueta vacía, Tipo vacío
            ' no habilita ningún texto en el llamador).
            EventLogHelper.LogError("PerfilClienteHelper.ObtenerEstadoCliente", ex, $"ruc={ruc}")
        End Try
        ' After an error the state is still the empty one, with a gray color and no label or
        ' greeting.
        Return estado
    End Function

    ''' <summary>
    ''' Versión con conexión propia a partir de una cadena de conexión.
    ''' </summary>
    Public Function ObtenerEstadoCliente(cadenaConexion As String, ruc As String, terminalActual As Integer, ventaActual As Integer) As EstadoCliente
        Dim estado As New EstadoCliente()
        Try
            ' This overload only trims the RUC, so a value containing apostrophes or backslashes
            ' is compared as written.
            Dim rucLimpio = (If(ruc, "")).Trim()
            If rucLimpio.Length = 0 OrElse rucLimpio = CLIENTE_VARIOS Then Return estado
            Using cn As New MySqlConnection(cadenaConexion)
                cn.Open()
                Using cmd As New MySqlCommand("SELECT COUNT(*) tot, IFNULL(DATEDIFF(CURRENT_DATE, MAX(FechaHora)), -1) dias " &
                                              "  FROM tbl_pedidoh WHERE id_cliente = @ruc AND estado <> 99 " &
                                              "   AND NOT (id_terminal = @t AND id_venta = @v)", cn)
                    cmd.Parameters.AddWithValue("@ruc", rucLimpio)
                    cmd.Parameters.AddWithValue("@t", terminalActual)
                    cmd.Parameters.AddWithValue("@v", ventaActual)
                    Using dr = cmd.ExecuteReader()
                        If dr.Read() Then
                            ' If no row is read, the state stays empty, as it does after an error.
                            Clasificar(estado, Convert.ToInt32(dr("tot")), Convert.ToInt32(dr("dias")))
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("PerfilClienteHelper.ObtenerEstadoCliente (conexion propia)", ex, $"ruc={ruc}")
        End Try
        Return estado
    End Function

    ''' <summary>
    ''' The order of the branches matters. Zero orders is checked first, so the -1 day count is
    ''' never read as a date. "regresa" wins over "frecuente", so 8 orders with the last one 200
    ''' days ago gives "regresa".
    ''' </summary>
    Private Sub Clasificar(estado As EstadoCliente, totalPrevios As Integer, diasUltimo As Integer)
        estado.PedidosPrevios = totalPrevios
        estado.DiasDesdeUltimo = diasUltimo
        ' This flag is set from the count alone. It stays True for a "regresa" customer with 5 or
        ' more orders, even though Tipo is not "frecuente".
        estado.EsFrecuente = totalPrevios >= PEDIDOS_PARA_SER_FRECUENTE

        If totalPrevios = 0 Then
            estado.Etiqueta = "CLIENTE NUEVO"
            estado.Tipo = "nuevo"
        ElseIf diasUltimo >= DIAS_PARA_CONSIDERAR_QUE_REGRESA Then
            estado.Etiqueta = $"REGRESA · última compra hace {estado.MesesDesdeUltimo} meses"
            estado.Tipo = "regresa"
        ElseIf totalPrevios >= PEDIDOS_PARA_SER_FRECUENTE Then
            estado.Etiqueta = $"CLIENTE FRECUENTE · {totalPrevios} pedidos"
            estado.Tipo = "frecuente"
        Else
            estado.Etiqueta = $"CLIENTE RECURRENTE · {totalPrevios} pedidos"
            estado.Tipo = "recurrente"
        End If
    End Sub

    ''' <summary>
    ''' MEJORA · contexto de montos en el Chat del asistente.
    ''' Lee los totales del pedido actual (tbl_pedidoh) con su moneda, para que
    ''' el asistente pueda responder "cuánto va, con descuento/impuestos" sin
    ''' que el cajero tenga que recordarlo. Todo SELECT sobre los montos que la
    ''' pantalla ya calcula y persiste: cero cálculo, módulo financiero intacto.
    ''' </summary>
    Public Class MontosPedido
        ''' <summary>
        ''' This matches the IFNULL fallback in the query, so an order without a currency shows the
        ''' same symbol.
        ''' </summary>
        Public Property Simbolo As String = "S/"
        Public Property Subtotal As Decimal = 0D
        Public Property Descuentos As Decimal = 0D
        Public Property Impuestos As Decimal = 0D
        Public Property Total As Decimal = 0D
        ''' <summary>
        ''' Hay stays False when no order matches or the read fails. All amounts are then 0, which
        ''' lets the caller tell a missing order from a zero total.
        ''' </summary>
        Public Property Hay As Boolean = False

        ''' <summary>Monto formateado.</summary>
        Public Function Formatear(monto As Decimal) As String
            ' N2 uses the current culture's separators. For example, 1234.5 can render as "S/
            ' 1,234.50".
            Return String.Format("{0} {1:N2}", Simbolo, monto)
        End Function
    End Class

    ''' <summary>
    ''' Totales del pedido identificado por terminal/venta.
    ''' Usa una conexión propia e independiente.
    ''' </summary>
    Public Function ObtenerMontosPedido(cadenaConexion As String, terminal As Integer, venta As Integer) As MontosPedido
        Dim m As New MontosPedido()
        Try
            Using cn As New MySqlConnection(cadenaConexion)
                cn.Open()
                Using cmd As New MySqlCommand(
                    "SELECT p.Subtotal, p.Descuentos, p.Impuestos, p.Total, " &
                    "       IFNULL(mo.Simbolo, 'S/') AS simbolo, " &
                    "IFNULL(p.id_cliente,'') AS ruc " &
                    "  FROM tbl_pedidoh p " &
                    "  LEFT JOIN tbl_monedas mo ON mo.id = p.id_moneda " &
                    " WHERE p.id_terminal = @t AND p.id_venta = @v", cn)
                    cmd.Parameters.AddWithValue("@t", terminal)
                    cmd.Parameters.AddWithValue("@v", venta)
                    Using dr = cmd.ExecuteReader()
                        If dr.Read() Then
                            m.Simbolo = dr("simbolo").ToString()
                            ' A NULL amount column is read as 0 rather than failing the whole
                            ' read.
                            m.Subtotal = If(IsDBNull(dr("Subtotal")), 0D, Convert.ToDecimal(dr("Subtotal")))
                            m.Descuentos = If(IsDBNull(dr("Descuentos")), 0D, Convert.ToDecimal(dr("Descuentos")))
                            m.Impuestos = If(IsDBNull(dr("Impuestos")), 0D, Convert.ToDecimal(dr("Impuestos")))
                            m.Total = If(IsDBNull(dr("Total")), 0D, Convert.ToDecimal(dr("Total")))
                            m.Hay = True
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("PerfilClienteHelper.ObtenerMontosPedido", ex,
                $"pedido={terminal}-{venta}")
        End Try
        Return m
    End Function

    ''' <summary>
    ''' MEJORA · Chat: RUC del cliente del pedido actual (SELECT sobre
    ''' tbl_pedidoh.id_cliente, el campo que la pantalla persiste). Retorna cadena
    ''' vacía ante cualquier error. Usa una conexión propia e independiente.
    ''' </summary>
    Public Function RucClienteDePedido(cadenaConexion As String, terminal As Integer, venta As Integer) As String
        Try
            Using cn As New MySqlConnection(cadenaConexion)
                cn.Open()
                Using cmd As New MySqlCommand(
                    "SELECT IFNULL(id_cliente,'') FROM tbl_pedidoh " &
                    "WHERE id_terminal = @t AND id_venta = @v", cn)
                    cmd.Parameters.AddWithValue("@t", terminal)
                    cmd.Parameters.AddWithValue("@v", venta)
                    ' ExecuteScalar gives Nothing when no order matches, which becomes "". An
                    ' error also returns "", so the caller cannot tell the two cases apart.
                    Return (If(cmd.ExecuteScalar(), "")).ToString()
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function
End Module
