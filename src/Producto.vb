''' <summary>
''' A product as the purchase screens pick it (tbl_productos). IdProducto is kept as text, the
''' way the product search hands it over.
''' </summary>
Public Class Producto
    Public Property IdProducto As String
    Public Property Codigo As String
    Public Property Descripcion As String
    Public Property UnidadMedida As String
    Public Property PrecioCompra As Decimal?
    Public Property IVAPorcentaje As Decimal
    Public Property PartidaPresupuestal As String
End Class
