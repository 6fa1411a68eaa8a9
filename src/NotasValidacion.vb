Imports System.Globalization
Imports System.Text

''' <summary>
''' Validaciones de las notas de crédito y débito antes de emitirlas.
''' Cada línea debe tener cantidad y precio mayores que cero: una línea 0-0
''' no pasa inadvertida, el usuario la corrige o la elimina antes de emitir.
''' La nota debe tener al menos una línea de detalle.
''' </summary>
Public Module NotasValidacion

    ''' <summary>
    ''' Resultado de la validación del detalle de una nota.
    ''' </summary>
    Public Class Resultado
        ''' <summary>True si la nota tiene su detalle y puede avanzar.</summary>
        Public Property EsValido As Boolean = True
        ''' <summary>Líneas con problema (cantidad y/o precio cero).</summary>
        Public Property Lineas As New List(Of LineaObservada)
        ''' <summary>Texto libre cuando el problema no son líneas concretas (nota sin detalle).</summary>
        Public Property Motivo As String = ""

        ''' <summary>
        ''' "08" is named a debit note and every other code a credit note. At most 15 lines are
        ''' listed; for example, 20 lines give 15 entries plus "… y 5 línea(s) más." With no lines,
        ''' Motivo is shown instead.
        ''' </summary>
        Public Function Mensaje(tipoDocumento As String) As String
            Dim nombre As String = If(tipoDocumento = "08", "Nota de Débito", "Nota de Crédito")
            Dim sb As New StringBuilder()
            If Lineas.Count = 0 Then
                sb.AppendLine($"La {nombre} no se puede emitir:")
                sb.AppendLine()
                sb.AppendLine(Motivo)
            Else
                sb.AppendLine($"La {nombre} no se puede emitir porque hay líneas con cantidad o precio en cero:")
                sb.AppendLine()
                For Each l In Lineas.Take(15)
                    sb.AppendLine("    • " & l.ToString())
                Next
                If Lineas.Count > 15 Then sb.AppendLine($"    … y {Lineas.Count - 15} línea(s) más.")
                sb.AppendLine()
                sb.AppendLine("Corrija esas líneas o elimínelas antes de emitir.")
            End If
            Return sb.ToString()
        End Function
    End Class

    Public Class LineaObservada
        Public Property Secuencia As Integer
        Public Property Articulo As String = ""
        Public Property Cantidad As Decimal
        Public Property Precio As Decimal

        ''' <summary>
        ''' The order of checks matters. A negative quantity is reported first, and the combined
        ''' zero case must come before the single-field cases.
        ''' </summary>
        Public ReadOnly Property Problema As String
            Get
                If Cantidad < 0 Then Return "cantidad negativa"
                If Cantidad <= 0 AndAlso Precio <= 0 Then Return "cantidad 0, precio 0"
                If Cantidad <= 0 Then Return "cantidad 0"
                Return "precio 0"
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return $"Línea {Secuencia}: {Articulo} — {Problema}"
        End Function
    End Class

    ''' <summary>
    ''' Escapa un texto para incluirlo entre comillas simples en una consulta.
    ''' </summary>
    Private Function TextoSql(valor As String) As String
        ' Backslashes are doubled as well as quotes, because MySQL treats a backslash inside a
        ' string literal as an escape. A null becomes an empty literal.
        Return If(valor, "").Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Revisa que la nota tenga al menos una línea con detalle y que cada línea tenga cantidad
    ''' y precio mayores que cero. Una línea 0-0 no se aprueba en silencio: debe corregirse o
    ''' eliminarse antes de emitir.
    ''' </summary>
    Public Function ValidarDetalle(tipoDocumento As String, serie As Integer, documento As Integer) As Resultado
        ' Starts valid. Only the checks below turn it invalid.
        Dim r As New Resultado()
        Try
            Dim sql As String =
                "SELECT Secuencia, id_articulo, Cantidad, Precio " &
                "  FROM tbl_ventad " &
                " WHERE id_terminal = " & serie & _
                "   AND id_venta    = " & documento & _
                "   AND TipDoc      = '" & TextoSql(tipoDocumento) & "'" &
                "   AND Flag IN ('P','R','V') " &
                "   AND (Cantidad <= 0 OR Precio <= 0) " &
                " ORDER BY Secuencia"
            Dim ds As DataSet = BDTools.CargaDS(sql)
            ' With no dataset, the detail cannot be verified and the note is blocked.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                r.EsValido = False
                r.Motivo = "No se pudo verificar el detalle de la nota: no se cargó el detalle."
                Return r
            End If

            For Each row As DataRow In ds.Tables(0).Rows
                Dim l As New LineaObservada With {
                    .Secuencia = CInt(Val(row("Secuencia").ToString())),
                    .Articulo = row("id_articulo").ToString().Trim(),
                    .Cantidad = CDec(Val(row("Cantidad").ToString().Replace(",", ""))),
                    .Precio = CDec(Val(row("Precio").ToString().Replace(",", "")))
                }
                r.Lineas.Add(l)
            Next

            ' Offending lines take precedence. Motivo stays empty, so Mensaje lists the lines.
            If r.Lineas.Count > 0 Then
                r.EsValido = False
                Return r
            End If

            Dim cuenta As String = Conexion.BuscarDato(
                "SELECT COUNT(*) FROM tbl_ventad WHERE id_terminal = " & serie & _
                "   AND id_venta    = " & documento & _
                "   AND TipDoc      = '" & TextoSql(tipoDocumento) & "'" &
                "   AND Flag IN ('P','B','R','V')", 0)
            Dim lineas As Integer = 0
            ' A count that cannot be read (BuscarDato gives "" when the query fails) blocks the note.
            If Not Integer.TryParse(cuenta, lineas) Then
                r.EsValido = False
                r.Motivo = "No se pudo verificar el detalle de la nota: no se leyó el número de líneas."
            ElseIf lineas = 0 Then
                r.EsValido = False
                r.Motivo = "No tiene ninguna línea de detalle. Debe tener al menos una línea con cantidad y precio."
            End If
        Catch ex As Exception
            EventLogHelper.LogError("NotasValidacion.ValidarDetalle", ex,
                $"td={tipoDocumento} {serie}-{documento}")
            ' Un error al verificar el detalle nunca debe dejar pasar la nota.
            r.EsValido = False
            r.Motivo = "No se pudo verificar el detalle de la nota: " & ex.Message
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Indica el remanente del comprobante base que todavía puede devolverse en crédito.
    ''' El factor registra lo consumido por las notas de crédito; el remanente es
    ''' 1 - sum(factor). Devuelve 1 si el documento no tiene historial de créditos
    ''' y 0 si no se pudo leer lo consumido.
    ''' </summary>
    Public Function CreditoDisponible(tipoBase As String, serie As Integer, documento As Integer) As Decimal
        ' Example: recorded factors of 0.4 and 0.35 leave 1 - 0.75 = 0.25. Over-consumption is
        ' clamped to 0. The sum is parsed with the invariant culture after commas are removed.
        Try
            Dim consumido As String = Conexion.BuscarDato(
                "SELECT IFNULL(SUM(factor), 0) FROM tbl_ncfactor" &
                " WHERE tdo = '" & TextoSql(tipoBase) & "'" &
                "   AND serieo = " & serie & _
                "   AND correlativoo = " & documento, 0)
            Dim yaConsumido As Decimal = 0D
            ' BuscarDato gives "" when the query fails: nothing is reported as available.
            If Not Decimal.TryParse(consumido.Replace(",", ""), NumberStyles.Any, CultureInfo.InvariantCulture, yaConsumido) Then
                Return 0D
            End If
            Return Math.Max(0D, 1D - yaConsumido)
        Catch ex As Exception
            EventLogHelper.LogError("NotasValidacion.CreditoDisponible", ex, $"{tipoBase} {serie}-{documento}")
            ' A read error reports nothing as available.
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Marca la nota como emitida por monto cero cuando el comprobante base es
    ''' Transferencia Gratuita: sus líneas pasan a Flag 'B' y la cabecera queda en cero.
    ''' </summary>
    Public Function MarcarNotaComoGratuita(serie As Integer, numeroNota As Integer, _
                                           Optional tipoNota As String = "07") As Boolean
        Try
            ' Lines are updated before the header. If the header update fails, the lines stay at
            ' 'B' and the function returns False.
            BDTools.UpdateRegistrosS(
                "UPDATE tbl_ventad SET Flag = 'B'" &
                " WHERE id_terminal = " & serie & _
                "   AND id_venta    = " & numeroNota & _
                "   AND TipDoc      = '" & TextoSql(tipoNota) & "'" & _
                "   AND Flag IN ('P','R','V')")
            ' The header is zeroed whatever flags its lines carry.
            BDTools.UpdateRegistrosS(
                "UPDATE tbl_ventah SET Total = 0, Venta = 0" &
                " WHERE id_terminal = " & serie & _
                "   AND id_venta    = " & numeroNota & _
                "   AND TipDoc      = '" & TextoSql(tipoNota) & "'")
            EventLogHelper.LogInfo(
                $"Nota {tipoNota} {serie}-{numeroNota} emitida por monto cero: el comprobante base es Transferencia Gratuita.",
                $"{tipoNota} {serie}-{numeroNota}")
            Return True
        Catch ex As Exception
            EventLogHelper.LogError("NotasValidacion.MarcarNotaComoGratuita", ex, $"{tipoNota} {serie}-{numeroNota}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Aviso para el usuario cuando se interrumpe la emisión por líneas incompletas.
    ''' </summary>
    Public Sub AvisarBloqueo(propietario As IWin32Window, texto As String)
        ' The warning is modal and owned by the caller's window.
        MessageBox.Show(propietario, texto, "Datos incompletos en el detalle",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

End Module
