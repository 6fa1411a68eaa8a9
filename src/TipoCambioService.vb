''' <summary>
''' Lógica común del tipo de cambio. Es el mismo criterio para Financiero,
''' Compras y cualquier módulo que lo necesite: una única fuente de verdad.
'''
''' Orden de resolución de una fecha:
'''   1) Lo ya guardado en tbl_tc, sin importar quién lo ingresó.
'''   2) SUNAT, y lo que obtenga se guarda para las próximas veces.
'''   3) El último guardado anterior, marcado como arrastrado.
''' Si no llega por ninguna vía, hay que registrarlo a mano.
''' </summary>
Public Module TipoCambioService

    ''' <summary>
    ''' Default currency id for every public call; it is passed straight through as id_moneda to
    ''' tbl_tc and is not used in any other way here.
    ''' </summary>
    Public Const MONEDA_DOLAR As Integer = 2

    Public Enum Fuente
        Ninguna = 0
        Guardado = 1      ' ya estaba en tbl_tc
        Sunat = 2         ' se obtuvo y se guardó ahora
        Arrastrado = 3    ' no había para la fecha pedida; se usa el anterior
    End Enum

    ''' <summary>
    ''' Resultado de una consulta. La compra se trata como un dato, no como
    ''' algo que se calcule: la regla es que aparezca siempre que esté guardado
    ''' o haya llegado de SUNAT junto con la venta.
    ''' </summary>
    Public Class Resultado
        Public Property Compra As Decimal
        Public Property Venta As Decimal
        ''' <summary>Fecha a la que corresponde el tipo de cambio realmente obtenido.</summary>
        Public Property Fecha As Date
        ''' <summary>Fecha para la que se pidió. Si Fecha es menor, es un arrastre.</summary>
        Public Property FechaSolicitada As Date
        Public Property Origen As Fuente

        ''' <summary>True cuando no se usó el valor publicado para la fecha consultada.</summary>
        Public ReadOnly Property EsArrastre As Boolean
            Get
                ' Either condition is enough. A stored row whose Fecha differs from the requested
                ' date counts as carried forward even when Origen is Guardado.
                Return Origen = Fuente.Arrastrado OrElse Fecha <> FechaSolicitada
            End Get
        End Property

        ''' <summary>
        ''' Only Venta decides whether a rate exists. A result with Compra set but Venta at zero
        ''' counts as "no rate".
        ''' </summary>
        Public ReadOnly Property Hay As Boolean
            Get
                Return Venta > 0D
            End Get
        End Property

        Public ReadOnly Property Descripcion As String
            Get
                If Not Hay Then Return "sin tipo de cambio"
                If EsArrastre Then
                    ' For example, Venta 3.7512 stored for a Friday and requested for the Sunday
                    ' shows the amount with four decimals, the Friday date, and the Sunday as the
                    ' date with nothing published.
                    Return String.Format("{0:N4} (del {1:dd/MM/yyyy}, no hay publicado para el {2:dd/MM/yyyy})",
                                         Venta, Fecha, FechaSolicitada)
                End If
                Return String.Format("{0:N4} del {1:dd/MM/yyyy}", Venta, Fecha)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Tipo de cambio de una fecha, aplicando el orden y reglas del módulo.
    ''' </summary>
    Function Obtener(fecha As Date, Optional idMoneda As Integer = MONEDA_DOLAR,
                     Optional consultarSunat As Boolean = True) As Resultado
        ' Fallback when every step fails: Venta stays 0, so Hay is False and Origen stays Ninguna.
        ' Callers must check Hay.
        Dim r As New Resultado With {
            .FechaSolicitada = fecha.Date,
            .Fecha = fecha.Date,
            .Origen = Fuente.Ninguna
        }

        ' 1) Guardado.
        Dim guardado = LeerGuardado(fecha.Date, idMoneda)
        ' A stored row wins over SUNAT even when consultarSunat is True, so a MANUAL value is
        ' never replaced here. A read error also returns Nothing and falls through to SUNAT.
        If guardado IsNot Nothing Then Return guardado

        ' 2) SUNAT, y lo que se obtiene se guarda para que lo use Financiero y Compras.
        If consultarSunat Then
            Dim c = SunatHelper.ObtenerCotizacion(fecha.Date)
            If c.Hay Then
                r.Venta = c.Venta
                r.Compra = c.Compra
                r.Origen = Fuente.Sunat
                ' The result is returned whether or not the save worked. A failed save is only
                ' logged, so the next call for that date asks SUNAT again.
                Guardar(fecha.Date, idMoneda, r.Compra, r.Venta, "SUNAT")
                Return r
            End If
        End If

        ' 3) Arrastre del último registrado.
        Dim previo = LeerAnterior(fecha.Date, idMoneda)
        If previo IsNot Nothing Then
            previo.FechaSolicitada = fecha.Date
            previo.Origen = Fuente.Arrastrado
            Return previo
        End If

        Return r
    End Function

    ''' <summary>Atajo: sólo la venta, que es lo usual al convertir USD a PESOS.</summary>
    Function Venta(fecha As Date, Optional idMoneda As Integer = MONEDA_DOLAR) As Decimal
        ' Returns 0 when no rate exists, and always allows the SUNAT lookup. Check for zero before
        ' dividing or converting.
        Return Obtener(fecha, idMoneda).Venta
    End Function

    Private Function LeerGuardado(fecha As Date, idMoneda As Integer) As Resultado
        Try
            Dim dt = DatabaseHelper.ExecuteQuery("SELECT Compra, Venta, Fecha FROM tbl_tc " &
                                                 "WHERE id_moneda=@m AND Fecha=@f",
                                                 New MySql.Data.MySqlClient.MySqlParameter("@m", idMoneda),
                                                 New MySql.Data.MySqlClient.MySqlParameter("@f", fecha))
            ' Both "no row" and a caught exception return Nothing. Obtener cannot tell a missing
            ' rate from a failed query.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing

            Return New Resultado With {
                .Compra = Convert.ToDecimal(dt.Rows(0)("Compra")),
                .Venta = Convert.ToDecimal(dt.Rows(0)("Venta")),
                .Fecha = Convert.ToDateTime(dt.Rows(0)("Fecha")),
                .FechaSolicitada = fecha,
                .Origen = Fuente.Guardado
            }
        Catch ex As Exception
            EventLogHelper.LogError("TipoCambioService.LeerGuardado", ex, fecha.ToString("yyyy-MM-dd"))
            Return Nothing
        End Try
    End Function

    Private Function LeerAnterior(fecha As Date, idMoneda As Integer) As Resultado
        Try
            ' Strictly earlier dates only, newest first. The requested day itself was already
            ' checked by LeerGuardado.
            Dim dt = DatabaseHelper.ExecuteQuery("SELECT Compra, Venta, Fecha FROM tbl_tc " &
                                                 " WHERE id_moneda=@m AND Fecha < @f " &
                                                 "ORDER BY Fecha DESC LIMIT 1",
                                                 New MySql.Data.MySqlClient.MySqlParameter("@m", idMoneda),
                                                 New MySql.Data.MySqlClient.MySqlParameter("@f", fecha))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing

            Return New Resultado With {
                .Compra = Convert.ToDecimal(dt.Rows(0)("Compra")),
                .Venta = Convert.ToDecimal(dt.Rows(0)("Venta")),
                .Fecha = Convert.ToDateTime(dt.Rows(0)("Fecha")),
                .FechaSolicitada = fecha,
                .Origen = Fuente.Arrastrado
            }
        Catch ex As Exception
            EventLogHelper.LogError("TipoCambioService.LeerAnterior", ex, fecha.ToString("yyyy-MM-dd"))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The upsert overwrites whatever is stored for that currency and date, including a manual
    ''' entry, and stamps the current user and NOW(). It relies on a unique key that a second row
    ''' for the same pair collides with.
    ''' </summary>
    Function Guardar(fecha As Date, idMoneda As Integer, compra As Decimal, venta As Decimal,
                     origen As String) As Boolean
        Try
            DatabaseHelper.ExecuteNonQuery(
                "INSERT INTO tbl_tc (id_moneda, Fecha, Compra, Venta, origen, usuario_registro, fecha_registro) " &
                "VALUES (@m, @f, @c, @v, @o, @u, NOW()) " &
                "ON DUPLICATE KEY UPDATE Compra=@c, Venta=@v, origen=@o, usuario_registro=@u, fecha_registro=NOW()",
                New MySql.Data.MySqlClient.MySqlParameter("@m", idMoneda),
                New MySql.Data.MySqlClient.MySqlParameter("@f", fecha),
                New MySql.Data.MySqlClient.MySqlParameter("@c", compra),
                New MySql.Data.MySqlClient.MySqlParameter("@v", venta),
                New MySql.Data.MySqlClient.MySqlParameter("@o", origen),
                New MySql.Data.MySqlClient.MySqlParameter("@u", BDTools._usuarioLogueado))
            Return True
        Catch ex As Exception
            EventLogHelper.LogError("TipoCambioService.Guardar", ex,
                                    String.Format("{0:yyyy-MM-dd} {1}", fecha, origen))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Descarga todo el rango de meses en grupo, salteando las fechas ya guardadas.
    ''' Se usa en lote: recorrer por mes cubre los feriados sin tener que pedir uno
    ''' por uno. Returns (cantidad guardada, si se alcanzó el límite de SUNAT).
    ''' </summary>
    Function SincronizarMeses(desde As Date, hasta As Date, Optional idMoneda As Integer = MONEDA_DOLAR) _
            As (Guardados As Integer, Limitado As Boolean)

        Dim guardados As Integer = 0
        ' Both ends are moved to the first of the month so the last month is always included. For
        ' example, 20 Jan to 5 Mar makes three requests: Jan, Feb and Mar.
        Dim mes = New Date(desde.Year, desde.Month, 1)
        Dim hastaMes = New Date(hasta.Year, hasta.Month, 1)

        Do While mes <= hastaMes
            Dim lista = SunatHelper.ObtenerMes(mes.Year, mes.Month)
            ' Si vino un solo elemento y trae el aviso, la consulta quedó limitada.
            If lista.Count = 1 AndAlso lista(0).Limitado Then Return (guardados, True)

            For Each c In lista
                ' ObtenerMes returns the whole month, so days outside desde..hasta in the first
                ' and last months are dropped.
                If c.Fecha < desde.Date OrElse c.Fecha > hasta.Date Then Continue For
                ' Skipping stored dates keeps Guardar's overwrite from replacing manual entries
                ' during a bulk sync.
                If LeerGuardado(c.Fecha, idMoneda) IsNot Nothing Then Continue For
                If Guardar(c.Fecha, idMoneda, c.Compra, c.Venta, "SUNAT") Then guardados += 1
            Next
            mes = mes.AddMonths(1)
        Loop

        Return (guardados, False)
    End Function

    ''' <summary>
    ''' Descarga día por día todo el rango que falte, salteando lo ya guardado.
    ''' Una consulta por cada fecha: lento pero exhaustivo. Se va informando el
    ''' avance a medida que cada fecha queda resuelta. Si la SUNAT pone límite, se
    ''' corta y se informa.
    ''' </summary>
    Function SincronizarRango(desde As Date, hasta As Date, Optional idMoneda As Integer = MONEDA_DOLAR,
                              Optional avance As Action(Of Date, Decimal) = Nothing) As Integer
        ' Unlike SincronizarMeses, a SUNAT limit only ends the loop. The caller gets the count so
        ' far with no separate flag.
        Dim descargados As Integer = 0

        Dim f = desde.Date
        ' Inclusive on both ends. If desde is after hasta, nothing runs and 0 is returned.
        Do While f <= hasta.Date
            ' Dates already stored are skipped without calling avance, so progress reports only
            ' the dates that were queried.
            If LeerGuardado(f, idMoneda) Is Nothing Then
                Dim c = SunatHelper.ObtenerCotizacion(f)
                If c.Limitado Then Exit Do
                If c.Hay Then
                    If Guardar(f, idMoneda, c.Compra, c.Venta, "SUNAT") Then descargados += 1
                    ' avance receives the fetched venta even if Guardar failed.
                    If avance IsNot Nothing Then avance.Invoke(f, c.Venta)
                Else
                    ' A zero tells the callback that SUNAT had no rate for that date.
                    If avance IsNot Nothing Then avance.Invoke(f, 0D)
                End If
            End If
            f = f.AddDays(1)
        Loop

        Return descargados
    End Function

End Module
