''' <summary>
''' A supplier of the purchasing module (tbl_oc_proveedores).
''' </summary>
Public Class Proveedores
    Public Property IdProveedor As Integer
    Public Property CodigoProveedor As String
    Public Property Nombre As String
    Public Property RFC As String
    Public Property Direccion As String
    Public Property Telefono As String
    Public Property Email As String
    Public Property ContactoPrincipal As String
    Public Property TipoProveedor As String
    Public Property Pais As String
    Public Property DiasCredito As Integer
    ''' <summary>
    ''' LimiteCredito can be Nothing. DiasCredito and Activo are not nullable, so an unset supplier
    ''' has 0 credit days and is inactive.
    ''' </summary>
    Public Property LimiteCredito As Decimal?
    Public Property CuentaBancaria As String
    Public Property Activo As Boolean
End Class
