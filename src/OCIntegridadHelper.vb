Option Strict On
Option Explicit On

Imports MySql.Data.MySqlClient

''' <summary>
''' Centraliza las verificaciones de integridad de las compras (módulo de
''' Órdenes de Compra). Una factura no debe registrarse dos veces:
''' ni como gasto de importación de una OC ni como pago por caja chica.
''' </summary>
Public Module OCIntegridadHelper

    ''' <summary>
    ''' Resultado de una verificación de duplicidad: indica si la compra ya está
    ''' vinculada a un gasto de importación de una OC o ya consta como pagada por
    ''' caja chica, y arma un mensaje de advertencia para mostrarle al usuario.
    ''' </summary>
    Public Class ResultadoDuplicidad
        ''' <summary>La factura ya está registrada como gasto de una OC.</summary>
        Public Property YaEsGastoOC As Boolean
        ''' <summary>
        ''' Warning text for YaEsGastoOC; it stays empty when that flag is False, and Mensaje reads
        ''' it only when the flag is set.
        ''' </summary>
        Public Property InfoGastoOC As String = ""
        ''' <summary>La factura ya consta como pagada por una caja chica.</summary>
        Public Property YaPagadoCajaChica As Boolean
        ''' <summary>
        ''' Warning text for YaPagadoCajaChica; it stays empty when that flag is False, and Mensaje
        ''' reads it only when the flag is set.
        ''' </summary>
        Public Property InfoCajaChica As String = ""

        ''' <summary>True si se detectó cualquier forma de duplicidad.</summary>
        Public ReadOnly Property HayDuplicidad As Boolean
            Get
                Return YaEsGastoOC OrElse YaPagadoCajaChica
            End Get
        End Property

        ''' <summary>Mensaje consolidado (vacío si no hay duplicidad).</summary>
        Public ReadOnly Property Mensaje As String
            Get
                ' Joins only the flagged warnings, one per line. The OC warning comes first, and
                ' with neither flag set the result is an empty string.
                Dim partes As New List(Of String)
                If YaEsGastoOC Then partes.Add(InfoGastoOC)
                If YaPagadoCajaChica Then partes.Add(InfoCajaChica)
                Return String.Join(vbCrLf, partes)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Verifica si una compra ya fue registrada antes como gasto de una OC
    ''' (tbl_oc_gastos_importacion) o ya fue pagada por caja chica
    ''' (tbl_compras_pago con tipo_pago = 'CAJA_CHICA').
    ''' </summary>
    ''' <param name="idGastoExcluir">
    ''' Cuando se está editando un gasto de la OC, excluye su propia fila de la
    ''' comprobación de gasto (pasar su id); así una factura puede re-vincularse.
    ''' </param>
    Public Function VerificarDuplicidadCompra(ByVal idCompra As Integer,
                                              Optional ByVal idGastoExcluir As Integer = 0) As ResultadoDuplicidad
        Dim res As New ResultadoDuplicidad
        ' A non-positive id returns an empty result, meaning no duplicity, without querying the
        ' database.
        If idCompra <= 0 Then Return res

        ' Errors are logged and swallowed, so a failing query reports no duplicity instead of
        ' blocking the user. Flags already set by the first query survive a failure in the second.
        Try
            ' ─ 1) ¿Ya es gasto de una OC? ─
            Dim qGasto As String = _
                "SELECT g.id_gasto, g.id_oc, g.concepto, o.numero_oc " & _
                "  FROM tbl_oc_gastos_importacion g " & _
                "  LEFT JOIN tbl_oc_ordenes_compra o ON o.id_oc = g.id_oc " & _
                " WHERE g.id_compra = @idc AND g.id_gasto <> @excl " & _
                " ORDER BY g.id_gasto DESC LIMIT 1"
            ' With the default idGastoExcluir of 0, the exclusion drops only a row whose id_gasto
            ' is 0.
            Dim dtG As DataTable = DatabaseHelper.ExecuteQuery(qGasto, _
                MySqlParameterHelper.CreateIntParameter("@idc", idCompra), _
                MySqlParameterHelper.CreateIntParameter("@excl", idGastoExcluir))
            If dtG IsNot Nothing AndAlso dtG.Rows.Count > 0 Then
                Dim r As DataRow = dtG.Rows(0)
                ' The LEFT JOIN keeps expenses whose order row is missing, and the label then
                ' falls back to the id, for example "OC #57".
                Dim numOC As String = If(r.IsNull("numero_oc"), "OC #" & r("id_oc").ToString(), r("numero_oc").ToString())
                res.YaEsGastoOC = True
                res.InfoGastoOC = "⚠ Esta factura YA está registrada como gasto de importación en " & numOC & " " & _
                                  "(gasto #" & r("id_gasto").ToString() & ": " & r("concepto").ToString() & ")."
            End If

            ' ─ 2) ¿Ya fue pagada por caja chica? ─
            Dim qCC As String = _
                "SELECT id_cajachica, SUM(monto) monto " & _
                "  FROM tbl_compras_pago " & _
                " WHERE id_compra = @idc AND tipo_pago = 'CAJA_CHICA' " & _
                " GROUP BY id_cajachica LIMIT 1"
            ' Grouping by id_cajachica with LIMIT 1 reports a single petty-cash box. If several
            ' boxes paid the invoice, only one appears, with that box's summed amount.
            Dim dtC As DataTable = DatabaseHelper.ExecuteQuery(qCC, _
                MySqlParameterHelper.CreateIntParameter("@idc", idCompra))
            If dtC IsNot Nothing AndAlso dtC.Rows.Count > 0 Then
                Dim r As DataRow = dtC.Rows(0)
                ' A payment row with no box id still counts as paid and shows as "CC#?".
                Dim ccId As String = If(r.IsNull("id_cajachica"), "?", r("id_cajachica").ToString())
                Dim monto As Decimal = If(r.IsNull("monto"), 0D, Convert.ToDecimal(r("monto")))
                res.YaPagadoCajaChica = True
                res.InfoCajaChica = "⚠ Esta factura YA fue pagada por Caja Chica CC#" & ccId & " " & _
                                    "(S/ " & Format(monto, "N2") & "). Registrarla también aquí duplicaría el gasto."
            End If
        Catch ex As Exception
            EventLogHelper.LogError("OCIntegridadHelper.VerificarDuplicidadCompra", ex, _
                "idCompra=" & idCompra)
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Versión ligera: devuelve solo el texto de aviso cuando la factura ya es un
    ''' gasto de importación de una OC. Cadena vacía si no hay duplicidad.
    ''' </summary>
    Public Function CompraYaEsGastoOC(ByVal idCompra As Integer) As String
        ' There is no exclusion parameter here, so an expense being edited reports its own row.
        ' Errors are logged and return "", the same as no duplicate.
        If idCompra <= 0 Then Return ""
        Try
            Const q As String = _
                "SELECT g.id_gasto, g.id_oc, o.numero_oc " & _
                "  FROM tbl_oc_gastos_importacion g " & _
                "  LEFT JOIN tbl_oc_ordenes_compra o ON o.id_oc = g.id_oc " & _
                " WHERE g.id_compra = @idc ORDER BY g.id_gasto DESC LIMIT 1"
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(q, _
                MySqlParameterHelper.CreateIntParameter("@idc", idCompra))
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim r As DataRow = dt.Rows(0)
                Dim numOC As String = If(r.IsNull("numero_oc"), "OC #" & r("id_oc").ToString(), r("numero_oc").ToString())
                Return "La factura ya está registrada como gasto de importación en " & numOC & " " & _
                       "(gasto #" & r("id_gasto").ToString() & ")."
            End If
        Catch ex As Exception
            EventLogHelper.LogError("OCIntegridadHelper.CompraYaEsGastoOC", ex, _
                "idCompra=" & idCompra)
        End Try
        Return ""
    End Function
End Module
