Imports MySql.Data.MySqlClient

''' <summary>
''' Divide la cuenta de una mesa: corre los ítems elegidos del pedido actual
''' a un pedido NUEVO (sp_dividir_pedido). Reglas de negocio y refresco de grillas
''' los deja el llamador; acá sólo se invoca el SP.
''' </summary>
Public Module DividirCuentaService

    ''' <summary>Pasa las líneas listadas al nuevo pedido y devuelve el número de pedido
    ''' nuevo, o 0 si no se creó nada.</summary>
    Public Function Dividir(terminal As Integer, pedido As Integer, lineas As String,
                            clienteDoc As String, clienteNombre As String, usuario As String) As Integer
        ' The shared connection is used as-is and is not opened here. Errors from the
        ' procedure propagate to the caller.
        Using cmd As New MySqlCommand("sp_dividir_pedido", cnMySQL)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue("p_terminal", terminal)
            cmd.Parameters.AddWithValue("p_pedido", pedido)
            ' The line list is passed unchanged. Its format is whatever sp_dividir_pedido
            ' expects.
            cmd.Parameters.AddWithValue("p_lineas", lineas)
            ' Null client and user values become empty strings, and all of them are trimmed.
            cmd.Parameters.AddWithValue("p_cliente", If(clienteDoc, "").Trim())
            cmd.Parameters.AddWithValue("p_nombre", If(clienteNombre, "").Trim())
            cmd.Parameters.AddWithValue("p_usuario", If(usuario, "").Trim())
            Dim pNuevo As New MySqlParameter("p_nuevo", MySqlDbType.Int32) With {.Direction = ParameterDirection.Output}
            cmd.Parameters.Add(pNuevo)
            cmd.ExecuteNonQuery()
            ' A NULL output becomes 0, the value callers read as no new order.
            If pNuevo.Value Is Nothing OrElse IsDBNull(pNuevo.Value) Then Return 0
            Return Convert.ToInt32(pNuevo.Value)
        End Using
    End Function

End Module
