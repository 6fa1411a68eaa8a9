Imports iTextSharp.text

''' <summary>
''' Cifras de un turno de caja que CierredeCaja.ObtenerMetricasCaja reúne y la página de
''' resumen ejecutivo del cierre imprime.
''' </summary>
Public Class MetricasCaja
    ' Empresa y turno
    Public Property RucEmpresa As String = ""
    Public Property NombreEmpresa As String = ""
    Public Property Sucursal As String = ""
    Public Property Cajero As String = ""
    Public Property Horario As String = ""

    ' Ventas
    Public Property VentaNeta As Decimal
    Public Property Descuentos As Decimal
    Public Property VentaBruta As Decimal
    Public Property CantTickets As Integer
    Public Property TicketProm As Decimal

    ' Movimientos de caja y arqueo
    Public Property GastosCaja As Decimal
    Public Property FondoInicial As Decimal
    Public Property CobrosEfectivo As Decimal
    Public Property EgresosEfectivo As Decimal
    Public Property TransferidoCajaChica As Decimal
    Public Property GastosEfectivoReal As Decimal
    Public Property EfectivoNetoCalc As Decimal
    Public Property SaldoDepositar As Decimal
    Public Property EfectivoDeclarado As Decimal
    Public Property DiferenciaArqueo As Decimal

    ' SUNAT
    Public Property TicketsEmitidos As Integer
    Public Property TicketsAceptadosSunat As Integer
    Public Property DiffSunat As Integer

    ' Cobros
    Public Property CobrosTotales As Decimal
    Public Property DiffCobros As Decimal
    Public Property MetodosPago As New List(Of (String, Decimal))

    ' Anulaciones
    Public Property AnulCantTotal As Integer
    Public Property AnulMontoTotal As Decimal
    Public Property AnulCantEfectivo As Integer
    Public Property AnulMontoEfectivo As Decimal

    ' Pedidos
    Public Property PedidosCajeroCant As Integer
    Public Property PedidosCajeroMonto As Decimal
    Public Property PedidosCajeroAnticipos As Decimal
    Public Property PedidosDiaCant As Integer
    Public Property PedidosDiaMonto As Decimal
    Public Property PedidosDiaAnticipos As Decimal

    ' Comparación con el día anterior (texto vacío: sin dato de ayer)
    Public Property VarVentaTxt As String = ""
    Public Property VarVentaColor As BaseColor = BaseColor.GRAY
    Public Property VarTicketsTxt As String = ""
    Public Property VarTicketsColor As BaseColor = BaseColor.GRAY
End Class
