''' <summary>
''' States of an order header (tbl_pedidoh.estado) as the code sets and reads them.
''' </summary>
Public Enum Enu_EstadoPedido
    Pendiente = 0
    Nuevo = 1
    Impreso = 2
    Guiado = 4
    Facturado = 5
    Cobrado = 6
    ListoParaRecoger = 7
    Anulado = 99
End Enum
