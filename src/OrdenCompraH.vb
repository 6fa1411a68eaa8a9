''' <summary>
''' Purchase order header (tbl_oc_ordenes_compra) with its lines. Amounts and optional keys are
''' nullable because the table allows NULL in them; Detalles starts as an empty list.
''' </summary>
Public Class OrdenCompraH
    Public Property IdOC As Integer
    Public Property NumeroOC As String
    Public Property TipoCompra As String
    Public Property FechaEmision As DateTime
    Public Property FechaEntregaEstimada As DateTime?
    Public Property PlazoEntregaDias As Integer?
    Public Property ReferenciaPI As String
    Public Property IdProveedor As Integer
    Public Property Proveedor As Proveedores
    Public Property IdIncoterm As Integer?
    Public Property Incoterm As String
    Public Property IdCondicionPago As Integer?
    Public Property Moneda As String
    Public Property TipoCambio As Decimal?
    Public Property Subtotal As Decimal?
    Public Property IVA As Decimal?
    Public Property Total As Decimal?
    Public Property Estado As String
    Public Property Prioridad As String
    Public Property CentroCosto As String
    Public Property Proyecto As String
    Public Property Observaciones As String
    Public Property UsuarioCreacion As String
    Public Property UsuarioModificacion As String
    Public Property Detalles As New List(Of DetalleOrden)
End Class
