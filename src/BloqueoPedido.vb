Imports MySql.Data.MySqlClient

''' <summary>
''' Bloqueo de pedido abierto: cuando dos equipos entran a un mismo pedido,
''' el segundo lo ve en modo consulta (los datos en pantalla siguen saliendo
''' sólo de la BD). El bloqueo sólo limita quién puede cobrarlo, imprimirlo
''' o emitirlo. El estado vive en la tabla <c>tbl_pedido_bloqueo</c>, común
''' para todos los módulos que entran a un mismo pedido.
'''
''' Modelo:
''' • Un bloqueo de 5 min o más se toma sin más; con menos de 5 min es de
'''   quien lo tiene (el otro entra en consulta).
''' • Por equipo, no por usuario: desde el mismo equipo se toma (o renueva)
'''   siempre; desde otro equipo, sólo si el bloqueo ya no está vigente.
''' El «vigor» se calcula con la misma tabla (fecha_hora vs NOW()) para que
''' los relojes de todos los puestos den igual (sin desfase por equipo).
''' </summary>
Public Module BloqueoPedido

    ''' <summary>Vigencia: un bloqueo de este tiempo o más deja de
    ''' serlo y se puede tomar.</summary>
    Public Const MINUTOS_VIGENCIA As Integer = 5

    ''' <summary>
    ''' Module-level state is shared by the whole process. There is only one current lock per
    ''' running application, and the table check runs once per session.
    ''' </summary>
    Private _tablaLista As Boolean = False
    Private _terminalActual As Integer = 0
    Private _ventaActual As Integer = 0

    ''' <summary>Equipo (máquina) que reclama el bloqueo: se persiste para
    ''' saber de qué equipo es cada bloqueo.</summary>
    Private Function Equipo() As String
        Try
            ' If the name cannot be read, "?" is stored and compared like any other machine
            ' name.
            Return My.Computer.Name
        Catch
            Return "?"
        End Try
    End Function

    ''' <summary>Usuario logueado (mismo origen que la bitácora) o, como
    ''' respaldo, la identidad de sesión.</summary>
    Private Function Usuario() As String
        Dim u As String = IdentidadSesion.UsuarioActual
        ' Never returns Nothing. The result is trimmed and may be empty, which is acceptable
        ' because usuario is NOT NULL.
        If u Is Nothing OrElse u.Trim.Length = 0 Then u = BDTools._usuarioLogueado
        If u Is Nothing Then u = ""
        Return u.Trim
    End Function

    ''' <summary>Crea la tabla si aún no existe (es idempotente). Corre una
    ''' sola vez por sesión.</summary>
    Private Sub AsegurarTabla()
        If _tablaLista Then Exit Sub
        ' The primary key (id_terminal, id_venta) allows at most one lock row per order. The
        ' upsert in Tomar relies on this.
        DatabaseHelper.ExecuteNonQuery(
            "CREATE TABLE IF NOT EXISTS tbl_pedido_bloqueo (" &
            "id_terminal INT NOT NULL," &
            " id_venta    INT NOT NULL," &
            " usuario     VARCHAR(50) NOT NULL," &
            " equipo      VARCHAR(60) NOT NULL," &
            " fecha_hora  DATETIME NOT NULL," &
            " PRIMARY KEY (id_terminal, id_venta)," &
            " KEY idx_fecha (fecha_hora)" &
            ") ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;")
        ' The flag is set only after the CREATE succeeds, so a failure is retried on the next
        ' call.
        _tablaLista = True
    End Sub

    ''' <summary>Resultado de <see cref="Tomar"/>: si no lo pudo tomar
    ''' conviene saber el estado en vivo (Usuario / Equipo / Minutos) para
    ''' mostrarlo.</summary>
    Public Class Resultado
        ''' <summary>True ⇒ quien llama quedó con el bloqueo (se puede
        ''' editar/imprimir/emitir).</summary>
        Public Property Concedido As Boolean = True
        ''' <summary>Si no lo tomó: quién lo tiene.</summary>
        Public Property Usuario As String = ""
        Public Property Equipo As String = ""
        Public Property Minutos As Integer = 0

        Public ReadOnly Property Detalle As String
            Get
                ' Usuario "", Equipo "PC2", Minutos 3 gives "otro usuario en PC2 (hace 3
                ' min)". With Minutos 0 it gives "(recién)".
                Dim u As String = If(Me.Usuario.Trim.Length > 0, Me.Usuario.Trim, "otro usuario")
                Dim eq As String = If(Equipo.Trim.Length > 0, String.Format(" en {0}", Equipo.Trim), "")
                Dim hace As String = If(Minutos <= 0, "recién", String.Format("hace {0} min", Minutos))
                Return String.Format("{0}{1} ({2})", u, eq, hace)
            End Get
        End Property
    End Class

    ''' <summary>Toma (o renueva) el bloqueo del pedido para este equipo.</summary>
    ''' <remarks>
    ''' Regla (ver cabecera del módulo): si el dueño es de un EQUIPO
    ''' DISTINTO y su bloqueo lleva menos de <see cref="MINUTOS_VIGENCIA"/>
    ''' min, el bloqueo es suyo ⇒ no lo toma. Si ya es propio, o ajeno pero
    ''' viejo (≥ 5 min), pisa y queda con él. Atómico con SELECT … FOR UPDATE
    ''' + UPSERT; se vuelve atrás si algo falla.
    '''
    ''' ¿Por qué el reloj va en SQL y no en .NET? Porque `fecha_hora` se
    ''' escribe con el `NOW()` de la BD; si comparáramos con
    ''' `DateTime.Now` del cliente y un puesto se desfasa uno o dos minutos,
    ''' la vigencia se cortaría antes (o después) de tiempo. Con
    ''' `TIMESTAMPDIFF(MINUTE, fecha_hora, NOW())` la antigüedad la mide el
    ''' mismo `NOW()` que la graba, así que ningún reloj local la afecta.
    ''' Devuelve el estado en vivo (Concedido / quién lo tiene / cuánto hace)
    ''' para que, si no lo tomó, la UI lo muestre.
    ''' </remarks>
    Public Function Tomar(terminal As Integer, venta As Integer) As Resultado
        Dim r As New Resultado With {.Concedido = True}
        ' Non-positive ids are granted without touching the database or the remembered order.
        If terminal <= 0 OrElse venta <= 0 Then Return r

        ' Soltar el anterior si se cambia de pedido.
        If _terminalActual <> terminal OrElse _ventaActual <> venta Then LiberarActual()

        Dim tran As MySqlTransaction = Nothing
        Try
            AsegurarTabla()
            Dim usr As String = Usuario()
            Dim eq As String = Equipo()

            ' Lectura del dueño y la antigüedad del bloqueo existente, todo
            ' en SQL (mismo reloj). CONCAT_WS arma "usuario|equipo|minutos".
            tran = DatabaseHelper.BeginTransaction()
            ' With an existing row, FOR UPDATE makes a second machine's read wait until this
            ' transaction ends. That way both cannot see the lock as free and overwrite each
            ' other. When there is no row, the scalar is Nothing and the order counts as free.
            Dim dato As Object = DatabaseHelper.ExecuteScalar(tran,
                "SELECT CONCAT_WS('|', usuario, equipo, TIMESTAMPDIFF(MINUTE, fecha_hora, NOW()))   " &
                "FROM tbl_pedido_bloqueo WHERE id_terminal = @t AND id_venta = @v FOR UPDATE",
                MySqlParameterHelper.CreateParameter("@t", terminal),
                MySqlParameterHelper.CreateParameter("@v", venta))

            ' Se puede tomar si está libre, si es de este equipo o si ya
            ' venció; si es de otro equipo y está vigente, queda en consulta.
            Dim puedoTomar As Boolean = True
            If dato IsNot Nothing AndAlso Not IsDBNull(dato) Then
                ' Example: "caja|PC2|7" gives owner "caja", machine "PC2" and 7 minutes. A
                ' non-numeric minutes field becomes 0 through Val.
                Dim p() As String = Convert.ToString(dato).Split("|"c)
                Dim duenioU As String = If(p.Length > 0, p(0), "")
                Dim duenioE As String = If(p.Length > 1, p(1).Trim, "")
                Dim minutos As Integer = If(p.Length > 2, CInt(Val(p(2))), 0)
                ' Machine names are compared ignoring case. TIMESTAMPDIFF truncates, so a lock
                ' that is 4 min 59 s old reads 4 and still belongs to its owner; at 5:00 it
                ' can be taken.
                puedoTomar = (String.Equals(duenioE, eq, StringComparison.OrdinalIgnoreCase) OrElse minutos >= MINUTOS_VIGENCIA)
                If Not puedoTomar Then
                    r.Concedido = False
                    r.Usuario = duenioU
                    r.Equipo = duenioE
                    r.Minutos = minutos
                End If
            End If

            ' This inserts a new row, or overwrites owner and timestamp on the existing one.
            ' The time always comes from the server's NOW().
            If puedoTomar Then
                ' Tomar ahora o renovar el que tengo: dueño y marca de tiempo.
                DatabaseHelper.ExecuteNonQuery(tran,
                    "INSERT INTO tbl_pedido_bloqueo (id_terminal, id_venta, usuario, equipo, fecha_hora)" &
                    " VALUES (@t, @v, @u, @e, NOW())" &
                    " ON DUPLICATE KEY UPDATE usuario = @u, equipo = @e, fecha_hora = NOW()",
                    MySqlParameterHelper.CreateParameter("@t", terminal),
                    MySqlParameterHelper.CreateParameter("@v", venta),
                    MySqlParameterHelper.CreateParameter("@u", Left(usr, 50)),
                    MySqlParameterHelper.CreateParameter("@e", Left(eq, 60)))
            End If

            ' The transaction also commits when the lock was refused, which releases the FOR
            ' UPDATE row lock.
            DatabaseHelper.CommitTransaction(tran)
            ' Clearing tran keeps the Catch from trying to roll back an already committed
            ' transaction.
            tran = Nothing

            ' Sólo recuerda el pedido actual si lo tomó; si no, no lo
            ' liberará después (no es suyo).
            If r.Concedido Then
                ' A refused order is not remembered, so LiberarActual never deletes another
                ' machine's lock.
                _terminalActual = terminal
                _ventaActual = venta
            End If
        Catch ex As Exception
            If tran IsNot Nothing Then
                Try
                    DatabaseHelper.RollbackTransaction(tran)
                Catch
                End Try
            End If
            EventLogHelper.LogError("BloqueoPedido: no se pudo tomar el bloqueo", ex, Nothing)
            ' Ante la duda se permite la edición (no bloquear el flujo por
            ' un fallo de una tabla auxiliar).
            r.Concedido = True
        End Try
        Return r
    End Function

    ''' <summary>Refresca la hora del bloqueo actual, si sigue siendo de
    ''' este equipo. Para uso programático acotado, no como tarea por
    ''' timer: así un bloqueo queda vivo mientras se sigue trabajando, pero
    ''' caduca solo si el equipo se va.</summary>
    Public Sub Refrescar()
        If _terminalActual <= 0 OrElse _ventaActual <= 0 Then Exit Sub
        Try
            ' Only a row still owned by this machine is touched. If another machine took the
            ' order over, no rows change. This runs outside any transaction.
            DatabaseHelper.ExecuteNonQuery(
                "UPDATE tbl_pedido_bloqueo SET fecha_hora = NOW() " &
                " WHERE id_terminal = @t AND id_venta = @v AND equipo = @e",
                MySqlParameterHelper.CreateParameter("@t", _terminalActual),
                MySqlParameterHelper.CreateParameter("@v", _ventaActual),
                MySqlParameterHelper.CreateParameter("@e", Left(Equipo(), 60)))
        Catch ex As Exception
            EventLogHelper.LogError("BloqueoPedido: no se pudo refrescar el bloqueo", ex, Nothing)
        End Try
    End Sub

    ''' <summary>Libera el bloqueo actual (si lo hay). Llamar al salir de
    ''' un pedido o al cerrar el formulario. Sólo borra si el bloqueo es de
    ''' este equipo, así que nunca pisa al otro.</summary>
    Public Sub LiberarActual()
        If _terminalActual <= 0 OrElse _ventaActual <= 0 Then Exit Sub
        Liberar(_terminalActual, _ventaActual)
        ' The state is cleared even if Liberar failed, because Liberar swallows its errors. A
        ' leftover row becomes takeable once it is 5 minutes old.
        _terminalActual = 0
        _ventaActual = 0
    End Sub

    ''' <summary>Libera el bloqueo de un pedido dado (si es de este
    ''' equipo).</summary>
    Public Sub Liberar(terminal As Integer, venta As Integer)
        Try
            ' Filtering by equipo means a lock taken over by another machine is left in place.
            DatabaseHelper.ExecuteNonQuery(
                "DELETE FROM tbl_pedido_bloqueo " &
                " WHERE id_terminal = @t AND id_venta = @v AND equipo = @e",
                MySqlParameterHelper.CreateParameter("@t", terminal),
                MySqlParameterHelper.CreateParameter("@v", venta),
                MySqlParameterHelper.CreateParameter("@e", Left(Equipo(), 60)))
        Catch ex As Exception
            EventLogHelper.LogError("BloqueoPedido: no se pudo liberar el bloqueo", ex, Nothing)
        End Try
    End Sub

End Module
