' Stands in for the exchange-rate web API that SunatHelper calls (GET .../tipo-cambio-sunat
' ?date=yyyy-MM-dd for one day, ?month=MM&year=yyyy for a month), which can't be reached from here.
' A small HttpListener on 127.0.0.1 that answers from the date it is asked: a business day up to
' today has a rate (its own, worked out from the date), a Saturday, Sunday or future day has none
' (404), a malformed request is refused (400), and more than LimitePorMinuto calls in a minute get
' 429, as the real service does when it is called too often.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Net
Imports System.Text

Namespace TipoCambioApi

    Public Class TipoCambioApiServer
        Implements IDisposable

        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _llamadas As New Queue(Of DateTime)
        Private ReadOnly _bloqueo As New Object()

        ''' <summary>Calls allowed in any 60 seconds before answering 429.</summary>
        Public Property LimitePorMinuto As Integer = 120

        Public Sub New(prefijo As String)
            _listener.Prefixes.Add(prefijo)
        End Sub

        Public Sub Start()
            _listener.Start()
            _listener.BeginGetContext(AddressOf Atender, Nothing)
        End Sub

        ''' <summary>
        ''' The rate of a business day: a value near 3.75 soles per dollar that moves with the date,
        ''' the buying rate 0.007 below the selling rate.
        ''' </summary>
        Public Shared Function Cotizacion(fecha As Date) As (Compra As Decimal, Venta As Decimal)
            Dim dias As Double = (fecha.Date - New Date(2000, 1, 1)).TotalDays
            Dim venta As Decimal = Math.Round(CDec(3.75 + 0.08 * Math.Sin(dias / 45.0) + 0.01 * Math.Cos(dias / 7.0)), 3)
            Return (venta - 0.007D, venta)
        End Function

        ''' <summary>Whether the date has a published rate: Monday to Friday, not after today.</summary>
        Public Shared Function Publicado(fecha As Date) As Boolean
            Return fecha.Date <= Date.Today AndAlso fecha.DayOfWeek <> DayOfWeek.Saturday AndAlso fecha.DayOfWeek <> DayOfWeek.Sunday
        End Function

        Private Sub Atender(ar As IAsyncResult)
            Dim ctx As HttpListenerContext
            Try
                ctx = _listener.EndGetContext(ar)
            Catch
                Return
            End Try
            Try
                _listener.BeginGetContext(AddressOf Atender, Nothing)
            Catch
            End Try
            Try
                Dim r = Responder(ctx.Request)
                Dim bytes = Encoding.UTF8.GetBytes(r.Cuerpo)
                ctx.Response.StatusCode = r.Estado
                ctx.Response.ContentType = "application/json; charset=utf-8"
                ctx.Response.ContentLength64 = bytes.Length
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Catch ex As Exception
                Try
                    ctx.Response.StatusCode = 500
                Catch
                End Try
            Finally
                Try
                    ctx.Response.Close()
                Catch
                End Try
            End Try
        End Sub

        Private Function Responder(req As HttpListenerRequest) As (Estado As Integer, Cuerpo As String)
            If Not req.Url.AbsolutePath.TrimEnd("/"c).EndsWith("/tipo-cambio-sunat", StringComparison.OrdinalIgnoreCase) Then
                Return (404, Mensaje("Ruta no encontrada: " & req.Url.AbsolutePath))
            End If
            If Limitado() Then Return (429, Mensaje("Limite de consultas alcanzado, intente en un minuto"))

            Dim fechaTxt As String = req.QueryString("date")
            If Not String.IsNullOrEmpty(fechaTxt) Then
                Dim fecha As Date
                If Not Date.TryParseExact(fechaTxt, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, fecha) Then
                    Return (400, Mensaje("Fecha invalida: " & fechaTxt))
                End If
                If Not Publicado(fecha) Then Return (404, Mensaje("No hay tipo de cambio publicado para " & fechaTxt))
                Return (200, Dia(fecha))
            End If

            Dim mes, anio As Integer
            If Integer.TryParse(req.QueryString("month"), mes) AndAlso Integer.TryParse(req.QueryString("year"), anio) AndAlso
               mes >= 1 AndAlso mes <= 12 AndAlso anio >= 1990 AndAlso anio <= 9999 Then
                Dim partes As New List(Of String)
                Dim d As New Date(anio, mes, 1)
                Do While d.Month = mes
                    If Publicado(d) Then partes.Add(Dia(d))
                    d = d.AddDays(1)
                Loop
                Return (200, "[" & String.Join(",", partes) & "]")
            End If
            Return (400, Mensaje("Indique date=yyyy-MM-dd o month=MM&year=yyyy"))
        End Function

        Private Function Limitado() As Boolean
            SyncLock _bloqueo
                Dim ahora = DateTime.UtcNow
                Do While _llamadas.Count > 0 AndAlso (ahora - _llamadas.Peek()).TotalSeconds >= 60
                    _llamadas.Dequeue()
                Loop
                If _llamadas.Count >= LimitePorMinuto Then Return True
                _llamadas.Enqueue(ahora)
                Return False
            End SyncLock
        End Function

        Private Shared Function Dia(fecha As Date) As String
            Dim c = Cotizacion(fecha)
            Return String.Format(CultureInfo.InvariantCulture,
                "{{""fecha"":""{0:yyyy-MM-dd}"",""compra"":{1},""venta"":{2},""origen"":""SUNAT"",""moneda"":""USD""}}",
                fecha, c.Compra, c.Venta)
        End Function

        Private Shared Function Mensaje(t As String) As String
            Return "{""message"":""" & t.Replace("\", "\\").Replace("""", "\""") & """}"
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                _listener.Stop()
                _listener.Close()
            Catch
            End Try
        End Sub
    End Class

End Namespace
