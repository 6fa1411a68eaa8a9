Namespace JalraLia
''' <summary>
''' Modelo de datos para los ítems de un Comprobante de Compra.
''' </summary>
Public Class DocumentoCompraDetalleModel

    ''' <summary>Identificador de base de datos (0 = no persistido)</summary>
    Public Property Id As Integer

    ''' <summary>Identificador del documento de cabecera</summary>
    Public Property IdDocumento As Integer

    ''' <summary>Número de línea del ítem</summary>
    Public Property Item As Integer

    ''' <summary>Código interno del producto/servicio (puede estar vacío)</summary>
    Public Property CodigoProducto As String

    ''' <summary>Código de producto SUNAT</summary>
    Public Property CodigoSunat As String

    ''' <summary>Descripción del ítem</summary>
    Public Property Descripcion As String

    ''' <summary>Unidad de medida SUNAT (ej. NIU, ZZ, BX)</summary>
    Public Property UnidadMedida As String

    ''' <summary>Cantidad</summary>
    Public Property Cantidad As Decimal

    ''' <summary>Precio unitario con IGV</summary>
    Public Property PrecioUnitario As Decimal

    ''' <summary>Valor unitario sin IGV</summary>
    Public Property ValorUnitario As Decimal

    ''' <summary>Subtotal sin IGV</summary>
    Public Property Subtotal As Decimal

    ''' <summary>IGV del ítem</summary>
    Public Property IgvItem As Decimal

    ''' <summary>ISC del ítem (0 si no aplica)</summary>
    Public Property IscItem As Decimal

    ''' <summary>ICBPER del ítem (0 si no aplica)</summary>
    Public Property IcbperItem As Decimal

    ''' <summary>Total del ítem</summary>
    Public Property TotalItem As Decimal

    ''' <summary>
    ''' Tipo de afectación IGV SUNAT (ej. 10=Gravado, 20=Exonerado, 30=Inafecto, 40=Exportación)
    ''' </summary>
    Public Property TipoAfectacionIgv As String

End Class
End Namespace
