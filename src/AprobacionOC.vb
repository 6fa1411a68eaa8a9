''' <summary>
''' Property-only data classes for purchase-order approval: an order summary, an approval step, a
''' per-level approval configuration and a history entry. They hold no logic, and the same IdOC,
''' IdAprobacion and NivelAprobacion fields repeat across the classes.
''' </summary>
Public Class OrdenCompraInfo
    Public Property IdOC As Integer
    Public Property NumeroOC As String
    Public Property Proveedor As String
    Public Property Estado As String
End Class

Public Class AprobacionOC
    Public Property IdAprobacion As Integer
    Public Property IdOC As Integer
    Public Property NivelAprobacion As Integer
    Public Property UsuarioAprobador As String
    ''' <summary>
    ''' Nullable, unlike HistorialOC.FechaAccion, so an approval step can exist without an
    ''' assignment or approval date.
    ''' </summary>
    Public Property FechaAsignacion As Date?
    Public Property FechaAprobacion As Date?
    Public Property EstadoAprobacion As String
    Public Property Comentarios As String
    Public Property UsuarioRegistro As String
    ''' <summary>
    ''' Typed as OrdenCompraH rather than the OrdenCompraInfo summary declared above.
    ''' </summary>
    Public Property OrdenCompra As OrdenCompraH
End Class

Public Class ConfiguracionAprobacion
    Public Property IdConfiguracion As Integer
    Public Property TipoCompra As String
    Public Property MontoMinimo As Decimal
    Public Property MontoMaximo As Decimal
    Public Property NivelAprobacion As Integer
    Public Property RolAprobador As String
    Public Property UsuarioAprobador As String
    Public Property Activo As Boolean
End Class

Public Class HistorialOC
    Public Property IdHistorial As Integer
    Public Property IdAprobacion As Integer
    Public Property IdOC As Integer
    Public Property NivelAprobacion As Integer
    Public Property UsuarioAprobador As String
    Public Property EstadoAnterior As String
    Public Property EstadoNuevo As String
    Public Property Comentarios As String
    Public Property UsuarioAccion As String
    ''' <summary>
    ''' Non-nullable, so when unset it holds Date's default value instead of Nothing.
    ''' </summary>
    Public Property FechaAccion As Date
    Public Property IpUsuario As String
    Public Property DetallesAdicionales As String
End Class
