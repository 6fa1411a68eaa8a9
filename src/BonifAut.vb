''' <summary>
''' Autorización de bonificaciones de la sesión. Se exige UNA vez por sesión y por venta,
''' al confirmar el pedido, con el PIN del encargado identificado. Si el encargado rechaza,
''' la operación se cancela y el pedido sigue como estaba.
''' </summary>
Public Module BonifAut

    ''' <summary>Bonificaciones ya autorizadas en esta sesión (por terminal-venta).</summary>
    Private ReadOnly _lock As New Object()
    ''' <summary>
    ''' Keys look like "terminal-venta", e.g. terminal 3, sale 15 gives "3-15". They live only
    ''' in memory, so approvals are lost when the process ends.
    ''' </summary>
    Private ReadOnly _autorizadas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Function Clave(terminal As Integer, venta As Integer) As String
        Return terminal & "-" & venta
    End Function

    Public Sub Autorizar(terminal As Integer, venta As Integer)
        Try
            ' HashSet is not thread-safe, hence the lock. Adding an existing key has no
            ' effect.
            SyncLock _lock
                _autorizadas.Add(Clave(terminal, venta))
            End SyncLock
        Catch
        End Try
    End Sub

    Public Function EstaAutorizada(terminal As Integer, venta As Integer) As Boolean
        Try
            SyncLock _lock
                Return _autorizadas.Contains(Clave(terminal, venta))
            End SyncLock
        Catch
            Return False
        End Try
    End Function

    ''' <summary>¿Hay bonificaciones en la venta?</summary>
    Public Function HayBonificaciones(terminal As Integer, venta As Integer) As Boolean
        ' This counts lines flagged 'V' that are not in state 99. A query error reads as no
        ' bonus items, so Exigir then returns True.
        Try
            Return Val(Convert.ToString(Conexion.BuscarDato(
                "select count(*) from tbl_pedidod where id_terminal=" & terminal &
                " and id_venta=" & venta & " and Flag='V' and Estado<>99", 0))) > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Exige (1 vez por sesión y venta) el PIN del encargado para confirmar las
    ''' bonificaciones. True si no hubo nada que autorizar o se autorizó; False si se rechazó.</summary>
    Public Function Exigir(terminal As Integer, venta As Integer, refDoc As String) As Boolean
        ' The sale is remembered only after a granted request. A refusal leaves it unmarked,
        ' so the next confirmation asks again.
        If Not HayBonificaciones(terminal, venta) Then Return True
        If EstaAutorizada(terminal, venta) Then Return True
        If AutorizacionService.Pedir("BONIFICAR", refDoc,
                                     "Hay ítems bonificados (regalados) sin autorizar — requiere supervisor") Then
            Autorizar(terminal, venta)
            Return True
        End If
        Return False
    End Function

End Module
