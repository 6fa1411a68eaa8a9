''' <summary>
''' A goods reception against a purchase order (tbl_oc_recepciones) with its lines. FechaFactura,
''' FechaVerificacion and TipoCambio are nullable because the table allows NULL in them.
''' </summary>
Public Class Recepcion
    Public Property IdRecepcion As Integer
    Public Property IdOC As Integer
    Public Property NumeroRecepcion As String
    Public Property FechaRecepcion As DateTime
    Public Property TipoRecepcion As String
    Public Property EstadoRecepcion As String
    Public Property Observaciones As String
    Public Property UsuarioRecepcion As String
    Public Property AlmacenDestino As String
    Public Property NumeroFactura As String
    Public Property FechaFactura As DateTime?
    Public Property TipoCambio As Decimal?
    Public Property FechaCreacion As DateTime
    Public Property FechaVerificacion As DateTime?
    Public Property UsuarioVerificacion As String
    Public Property Detalles As New List(Of DetalleRecepcion)
End Class

''' <summary>
''' One line of a reception (tbl_oc_detalles_recepcion), tied to its purchase-order line by
''' IdDetalleOC. PropiedadesAdicionales carries the computed balances the form shows (previous,
''' pending and maximum quantities).
''' </summary>
Public Class DetalleRecepcion
    Public Property IdDetalleRecepcion As Integer
    Public Property IdDetalleOC As Integer
    Public Property IdOrden As Integer
    Public Property IdDetalleOrden As Integer
    Public Property CodigoProducto As String
    Public Property Descripcion As String
    Public Property PrecioUnitario As Decimal
    Public Property CantidadSolicitada As Decimal
    Public Property CantidadRecibida As Decimal
    Public Property CantidadRechazada As Decimal
    Public Property Lote As String
    Public Property FechaCaducidad As DateTime?
    Public Property CondicionesEntrega As String
    Public Property Observaciones As String
    Public Property PropiedadesAdicionales As Dictionary(Of String, Object)
End Class
