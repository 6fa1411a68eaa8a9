''' <summary>
''' Repositorio de solo-lectura para la cadena de flujo de documentos
''' (pedido-origen + eventos + documentos generados). Lee de
''' <c>tbl_flujodocumentos</c> y enriquece con descripciones de eventos
''' y de tipos de documento.
''' </summary>
Public Class FlujoDocumentoRepository

    ''' <summary>
    ''' Not used by any method shown; queries go through the shared DatabaseHelper.ExecuteQuery.
    ''' </summary>
    Private ReadOnly _helper As New DatabaseHelper()

    ''' <summary>
    ''' Devuelve todos los eventos/documentos vinculados a la raíz (TDPedido,SeriePedido,NumeroPedido).
    ''' Si el TD llega como 'PD' o como un número, se acepta cualquier raíz 'PD' o numérica
    ''' con esa serie y número; en otro caso se filtra por TDPedido+Serie+Numero tal cual llegan.
    ''' </summary>
    Public Function ObtenerPorRaiz(ByVal tdPedido As String, ByVal seriePedido As Int32,
                                    ByVal numeroPedido As Int32) As List(Of EventoFlujo)
        ' Cuando el TD llega como 'PD' o como un número (UBL importado con el
        ' Evento como TD), no se filtra por el TD recibido sino por cualquier
        ' TDPedido 'PD' o numérico, junto con serie/número. Así se incluyen las
        ' NC/XC/refacturas que arrastran el pedido origen. Con cualquier otro TD
        ' se filtra por TDPedido = tdPedido.
        Dim sql As String = "SELECT f.Evento, IFNULL(e.Descripcion, f.Evento) AS evento_desc, " &
               "       IFNULL(e.Color, '#9ca3af') AS color, " &
               "       f.Fecha, f.TDPedido, f.SeriePedido, f.NumeroPedido, " &
               "       f.TDAnterior, f.SerieAnterior, f.NumeroAnterior, " &
               "       f.TipDoc, IFNULL(t.Descripcion, f.TipDoc) AS tipdoc_desc, " &
               "       IFNULL(t.Categoria, '') AS categoria, " &
               "       f.SerieDoc, f.NumeroDoc " &
               "  FROM tbl_flujodocumentos f " &
               "  LEFT JOIN tbl_flujodocumentos_eventos e ON e.Evento = f.Evento " &
               "  LEFT JOIN tbl_flujodocumentos_tipdocs  t ON t.TipDoc = f.TipDoc " &
               " WHERE " & If(tdPedido.ToUpperInvariant = "PD" OrElse
                              System.Text.RegularExpressions.Regex.IsMatch(tdPedido, "^\d+$"),
                                "(f.TDPedido = 'PD' OR f.TDPedido REGEXP '^[0-9]+$')",
                                "f.TDPedido = @td") & _
               "   AND f.SeriePedido = @ser AND f.NumeroPedido = @num " &
               " ORDER BY f.Fecha, e.Orden"
        ' Serie and number are always bound. The TD value is bound only when the SQL actually
        ' contains the @td placeholder.
        Dim p As New List(Of MySql.Data.MySqlClient.MySqlParameter) From
            {
                New MySql.Data.MySqlClient.MySqlParameter("@ser", seriePedido),
                New MySql.Data.MySqlClient.MySqlParameter("@num", numeroPedido)
            }
        ' The 'PD'/numeric branch writes a REGEXP filter with no @td placeholder, so @td is added
        ' only on the literal-TD branch.
        If Not sql.Contains("REGEXP") Then p.Add(New MySql.Data.MySqlClient.MySqlParameter("@td", tdPedido))
        Return Mapear(DatabaseHelper.ExecuteQuery(sql, p.ToArray()))
    End Function

    ''' <summary>
    ''' Localiza el documento en la cadena (por TD/Serie/Numero del <b>documento
    ''' actual</b>, ya sea como documento generado o como raíz) y devuelve toda
    ''' la cadena de su raíz (pedido origen + derivados). Si no se encuentra,
    ''' devuelve una lista vacía.
    ''' </summary>
    Public Function ObtenerPorDocumento(ByVal tipDoc As String, ByVal serieDoc As Int32,
                                         ByVal numeroDoc As Int32) As List(Of EventoFlujo)
        ' Matches the document either as a generated document or as a chain root. The earliest row
        ' by Fecha supplies the root triple.
        Dim sqlRoot As String =
            "SELECT TDPedido, SeriePedido, NumeroPedido " &
            "  FROM tbl_flujodocumentos " &
            " WHERE (TipDoc = @td AND SerieDoc = @ser AND NumeroDoc = @num) " &
            "    OR (TDPedido = @td AND SeriePedido = @ser AND NumeroPedido = @num) " &
            " ORDER BY Fecha LIMIT 1"
        Dim p() As MySql.Data.MySqlClient.MySqlParameter = {
            New MySql.Data.MySqlClient.MySqlParameter("@td", tipDoc),
            New MySql.Data.MySqlClient.MySqlParameter("@ser", serieDoc),
            New MySql.Data.MySqlClient.MySqlParameter("@num", numeroDoc)
        }
        ' Nothing or zero rows means the document is in no chain, and the caller gets an empty
        ' list instead of an exception.
        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(sqlRoot, p)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return New List(Of EventoFlujo)()
        End If
        Dim r As DataRow = dt.Rows(0)
        ' Re-queries by the root rather than by the document, so siblings and derived documents of
        ' the same order are returned too.
        Return ObtenerPorRaiz(r("TDPedido").ToString(), Convert.ToInt32(r("SeriePedido")),
                               Convert.ToInt32(r("NumeroPedido")))
    End Function

    ''' <summary>
    ''' Returns an empty list for Nothing. Serie, number and Fecha columns must be non-null, because
    ''' Convert throws on DBNull.
    ''' </summary>
    Private Function Mapear(ByVal dt As DataTable) As List(Of EventoFlujo)
        Dim l As New List(Of EventoFlujo)
        If dt Is Nothing Then Return l
        For Each r As DataRow In dt.Rows
            ' evento_desc, color, tipdoc_desc and categoria already fall back in SQL (IFNULL), so
            ' unmatched joins still map to text.
            l.Add(New EventoFlujo With
            {
                .Evento = r("Evento").ToString(),
                .EventoDescripcion = r("evento_desc").ToString(),
                .Color = r("color").ToString(),
                .Fecha = Convert.ToDateTime(r("Fecha")),
                .TDPedido = r("TDPedido").ToString(),
                .SeriePedido = Convert.ToInt32(r("SeriePedido")),
                .NumeroPedido = Convert.ToInt32(r("NumeroPedido")),
                .TDAnterior = r("TDAnterior").ToString(),
                .SerieAnterior = Convert.ToInt32(r("SerieAnterior")),
                .NumeroAnterior = Convert.ToInt32(r("NumeroAnterior")),
                .TipDoc = r("TipDoc").ToString(),
                .TipDocDescripcion = r("tipdoc_desc").ToString(),
                .TipDocCategoria = r("categoria").ToString(),
                .SerieDoc = Convert.ToInt32(r("SerieDoc")),
                .NumeroDoc = Convert.ToInt32(r("NumeroDoc"))
            })
        Next
        Return l
    End Function

    ''' <summary>
    ''' One row of the chain: root order, the previous document it came from, and the document it
    ''' produced.
    ''' </summary>
    Public Class EventoFlujo
        Public Property Evento As String
        Public Property EventoDescripcion As String
        Public Property Color As String
        Public Property Fecha As Date
        Public Property TDPedido As String
        Public Property SeriePedido As Int32
        Public Property NumeroPedido As Int32
        Public Property TDAnterior As String
        Public Property SerieAnterior As Int32
        Public Property NumeroAnterior As Int32
        Public Property TipDoc As String
        Public Property TipDocDescripcion As String
        Public Property TipDocCategoria As String
        Public Property SerieDoc As Int32
        Public Property NumeroDoc As Int32
        Public ReadOnly Property DocActualLabel As String
            Get
                ' The series prefix appears only when SerieDoc > 0. For example, FA, 1 and 42 give
                ' "FA 001-000042", while FA, 0 and 42 give "FA 000042".
                Return $"{TipDoc} {If(SerieDoc > 0, $"{SerieDoc:000}-", "")}{NumeroDoc:000000}"
            End Get
        End Property
        Public ReadOnly Property DocAnteriorLabel As String
            Get
                ' An empty TDAnterior means no previous document, so the label is empty rather
                ' than a zero-padded number.
                If String.IsNullOrEmpty(TDAnterior) Then Return ""
                Return $"{TDAnterior} {If(SerieAnterior > 0, $"{SerieAnterior:000}-", "")}{NumeroAnterior:000000}"
            End Get
        End Property
    End Class

End Class
