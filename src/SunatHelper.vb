Imports System.Net.Http
Imports System.Globalization
Imports Newtonsoft.Json.Linq
Imports System.Threading

Public Module SunatHelper

    Private ReadOnly _client As New HttpClient() With {
        .Timeout = TimeSpan.FromSeconds(20)
    }

    ' Cache de cotizaciones ya consultadas (fecha -> cotización)
    Private ReadOnly _cache As New Dictionary(Of String, Cotizacion)

    ' Control de frecuencia para no ser bloqueado por la API
    Private _ultimaLlamada As DateTime = DateTime.MinValue
    Private Const PAUSA_MS As Integer = 400

    Public Class Cotizacion
        Public Property Compra As Decimal
        Public Property Venta As Decimal
        Public Property Fecha As Date
        Public Property Limitado As Boolean
        Public ReadOnly Property Hay As Boolean
            Get
                ' A quote counts as present only with a positive sale rate. This is what decides
                ' caching and fallback.
                Return Venta > 0
            End Get
        End Property
    End Class

    Public Function ObtenerCotizacion(fecha As Date) As Cotizacion
        Dim clave = fecha.ToString("yyyy-MM-dd")
        If _cache.ContainsKey(clave) Then Return _cache(clave)

        Dim cot As New Cotizacion With {.Fecha = fecha.Date}
        Try
            Dim transcurrido = (DateTime.Now - _ultimaLlamada).TotalMilliseconds
            ' Keeps at least 400 ms between calls, shared with ObtenerMes. Example: 150 ms since
            ' the last call means a 250 ms sleep.
            If transcurrido < PAUSA_MS Then Thread.Sleep(PAUSA_MS - CInt(transcurrido))
            _ultimaLlamada = DateTime.Now

            Dim url = $"{UrlTipoCambio()}?date={clave}"
            Dim request = New HttpRequestMessage(HttpMethod.Get, url)
            request.Headers.Add("User-Agent", "RalraLio/1.0")

            Dim task = _client.SendAsync(request)
            task.Wait()

            ' A 429 response is returned with Limitado set, so callers can stop rather than retry.
            If task.Result.StatusCode = CType(429, Net.HttpStatusCode) Then
                cot.Limitado = True
                Return cot
            End If

            If Not task.Result.IsSuccessStatusCode Then Return cot

            Dim body = task.Result.Content.ReadAsStringAsync()
            body.Wait()

            Dim json = JObject.Parse(body.Result)
            cot.Venta = LeerDecimal(json, "venta")
            cot.Compra = LeerDecimal(json, "compra")
            ' A missing or zero buy rate takes the sale rate.
            If cot.Compra <= 0 Then cot.Compra = cot.Venta

            ' Only days with a rate are cached, so a failure or empty day is requested again on
            ' the next call.
            If cot.Hay Then _cache(clave) = cot
        Catch ex As Exception
            ' Si falla la consulta se registra y devolvemos una cotización vacía marcada
            ' como limitada, para que el fallback no insista.
            LogError("SunatHelper.ObtenerCotizacion", ex, clave)
            cot.Limitado = True
        End Try
        Return cot
    End Function

    Private Function LeerDecimal(obj As JObject, campo As String) As Decimal
        ' A missing field or unparsable text yields 0, which leaves Hay false.
        If obj(campo) Is Nothing Then Return 0D
        Dim valor As Decimal = 0D
        Decimal.TryParse(obj(campo).ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, valor)
        Return valor
    End Function

    ''' <summary>
    ''' Trae de SUNAT las cotizaciones de un mes completo en una sola consulta
    ''' y las deja en caché. Si la API limita, devuelve un único elemento
    ''' marcado como limitado.
    ''' </summary>
    Public Function ObtenerMes(anio As Integer, mes As Integer) As List(Of Cotizacion)
        Dim resultado As New List(Of Cotizacion)
        Try
            Dim transcurrido = (DateTime.Now - _ultimaLlamada).TotalMilliseconds
            If transcurrido < PAUSA_MS Then Thread.Sleep(PAUSA_MS - CInt(transcurrido))
            _ultimaLlamada = DateTime.Now

            Dim url = $"{UrlTipoCambio()}?month={mes:00}&year={anio}"
            Dim request = New HttpRequestMessage(HttpMethod.Get, url)
            request.Headers.Add("User-Agent", "RalraLio/1.0")

            Dim task = _client.SendAsync(request)
            task.Wait()

            If task.Result.StatusCode = CType(429, Net.HttpStatusCode) Then
                ' A rate limit is signaled by one empty quote with Limitado set. An empty list
                ' instead means an error or no data.
                resultado.Add(New Cotizacion With {.Limitado = True})
                Return resultado
            End If
            If Not task.Result.IsSuccessStatusCode Then Return resultado

            Dim body = task.Result.Content.ReadAsStringAsync()
            body.Wait()

            ' Se guardan solo los días que traen cotización.
            For Each token In JArray.Parse(body.Result)
                Dim obj = TryCast(token, JObject)
                If obj Is Nothing Then Continue For
                Dim fechaToken As Date
                If Not Date.TryParse(Convert.ToString(obj("fecha")), fechaToken) Then Continue For

                Dim cot As New Cotizacion With {
                    .Fecha = fechaToken.Date,
                    .Venta = LeerDecimal(obj, "venta"),
                    .Compra = LeerDecimal(obj, "compra")
                }
                If cot.Compra <= 0 Then cot.Compra = cot.Venta
                If Not cot.Hay Then Continue For

                ' Filling the per-day cache lets later ObtenerCotizacion calls for these days skip
                ' the network.
                _cache(fechaToken.ToString("yyyy-MM-dd")) = cot
                resultado.Add(cot)
            Next
        Catch ex As Exception
            LogError("SunatHelper.ObtenerMes", ex, $"{anio}-{mes:00}")
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Dirección del servicio de tipo de cambio: la clave tipo_cambio_url de tbl_config_apis_externas;
    ''' sin ella, la API pública.
    ''' </summary>
    Private Function UrlTipoCambio() As String
        Try
            Dim r = DatabaseHelper.ExecuteScalar("SELECT valor FROM tbl_config_apis_externas WHERE clave = 'tipo_cambio_url' LIMIT 1")
            If r IsNot Nothing AndAlso Not IsDBNull(r) AndAlso r.ToString().Trim().Length > 0 Then Return r.ToString().Trim()
        Catch
        End Try
        Return "https://api.apis.net.pe/v1/tipo-cambio-sunat"
    End Function

    Public Function ObtenerTipoCambio(fecha As Date) As Decimal
        Return ObtenerCotizacion(fecha).Venta
    End Function

    ''' <summary>
    ''' Igual que ObtenerTipoCambio, pero si no hay cotización para la fecha
    ''' (feriado o fin de semana) retrocede hasta 7 días hasta encontrar una.
    ''' Si no hay internet o la API limita, devuelve 0.
    ''' </summary>
    Public Function ObtenerTipoCambioConFallback(fecha As Date) As Decimal
        Dim fechaActual = fecha
        ' Seven attempts cover the given date plus the six days before it. Example: a Sunday with
        ' no rate tries Saturday, then Friday.
        For intento As Integer = 0 To 6
            Dim cot = ObtenerCotizacion(fechaActual)
            If cot.Hay Then Return cot.Venta
            If cot.Limitado Then Return 0D ' respetar el límite, no insistir
            fechaActual = fechaActual.AddDays(-1)
        Next
        Return 0D
    End Function

End Module
