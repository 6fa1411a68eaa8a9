''' <summary>
''' One line of a purchase order (tbl_oc_detalles). Importe, IVAImporte and TotalLinea are the
''' computed amounts of the line; IdProducto is empty for a free-text line.
''' </summary>
Public Class DetalleOrden
    Public Property IdDetalle As Integer
    Public Property IdOC As Integer
    Public Property IdProducto As Integer?
    Public Property CodigoProducto As String
    Public Property Descripcion As String
    Public Property Cantidad As Decimal
    Public Property CantidadPorCaja As Decimal?
    Public Property NumCajas As Decimal?
    Public Property UnidadMedida As String
    Public Property PrecioUnitario As Decimal
    Public Property Importe As Decimal?
    Public Property IVAPorcentaje As Decimal
    Public Property IVAImporte As Decimal?
    Public Property TotalLinea As Decimal?
    Public Property PartidaPresupuestal As String
    Public Property CentroCostoLinea As String
    Public Property Observaciones As String
End Class
