' Builds an order ("orden de pedido") as an A4 PDF from database rows. OrdenPDF is the entry
' point. It sets up the fonts, loads company and order data into the nested DTO classes and
' derives the file name and folder. It then hands everything to CrearPDFDocumento, which calls the
' Crear... section builders in a fixed order. CustomPageEvents draws the watermark and page number
' under every page. Errors are caught at each stage and passed to RegistrarError, so the caller
' only sees True or False. The font fields are shared instance state and must be set by
' InicializarEstilos before any section is rendered.
Imports System.IO
Imports System.Text
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Public Class OrderPDF
    ' Colores corporativos
    Private primaryColor As New BaseColor(44, 62, 80)      ' Azul oscuro corporativo
    Private secondaryColor As New BaseColor(52, 152, 219)   ' Azul claro accent
    Private accentColor As New BaseColor(231, 76, 60)     ' Rojo elegante
    Private successColor As New BaseColor(46, 204, 113)   ' Verde moderno

    ' Colores grises modernos
    Private lightGray As New BaseColor(245, 245, 245)
    Private mediumGray As New BaseColor(189, 195, 199)
    Private darkGray As New BaseColor(52, 73, 94)
    Private veryLightGray As New BaseColor(250, 250, 250)

    ' Fuentes profesionales
    Private fontTitleLarge As Font
    Private fontTitleMedium As Font
    Private fontTitleSmall As Font
    Private fontBody As Font
    Private fontBodySmall As Font
    Private fontBold As Font
    Private fontBoldSmall As Font
    Private fontHeader As Font
    Private fontTotal As Font
    Private fontWatermark As Font
    Private fontAccent As Font

    ''' <summary>
    ''' Page margins in points. The property defaults (bottom 40) are overridden by
    ''' ConfigurarDocumentoPDF, which sets the bottom margin to 35.
    ''' </summary>
    Public Class ConfigPDF
        Public Property MargenIzquierdo As Single = 30
        Public Property MargenDerecho As Single = 30
        Public Property MargenSuperior As Single = 30
        Public Property MargenInferior As Single = 40
    End Class

    Public Class ClienteInfo
        Public Property RUC As String
        Public Property Nombre As String
        Public Property Direccion As String
        Public Property Distrito As String
        Public Property Contacto As String
        Public Property Telefono As String
        Public Property Email As String
        Public Property EsClienteFrecuente As Boolean
        Public Property EstadoCliente As String
        Public Property EstadoTipo As String
    End Class

    Public Class DespachoInfo
        Public Property Direccion As String
        Public Property Distrito As String
        Public Property FechaDespacho As String
    End Class

    Public Class MonedaInfo
        Public Property Simbolo As String
        Public Property Descripcion As String
        Public Property Codigo As String
    End Class

    Public Class ItemPedido
        Public Property Codigo As String
        Public Property Descripcion As String
        Public Property Observaciones As String
        Public Property Cantidad As Decimal
        Public Property PrecioUnitario As Decimal
        Public Property PorcentajeDescuento As Decimal
        Public Property PrecioFinal As Decimal
        Public Property Total As Decimal
        Public Property Tipo As String
    End Class

    Public Class TotalesPedido
        Public Property Subtotal As Decimal
        Public Property Descuentos As Decimal
        Public Property Impuestos As Decimal
        Public Property Total As Decimal
    End Class

    Public Class Comentario
        Public Property Item As String
        Public Property Texto As String
    End Class

    Public Class EmpresaInfo
        Public Property Nombre As String
        Public Property NombreComercial As String
        Public Property RUC As String
        Public Property Direccion As String
        Public Property Comercial As String
        Public Property Telefono As String
        Public Property Email As String
        Public Property LogoPath As String
        Public Property Website As String
        Public Property Slogan As String
    End Class

    ''' <summary>
    ''' Aggregate that ObtenerInformacionPedido fills. Cliente, Despacho and Moneda are created only
    ''' when the order header row is found, whereas Items, Comentarios and Totales always exist.
    ''' </summary>
    Public Class PedidoInfo
        Public Property Terminal As String
        Public Property Correlativo As String
        Public Property Cliente As ClienteInfo
        Public Property Despacho As DespachoInfo
        Public Property Moneda As MonedaInfo
        Public Property Vendedor As String
        Public Property Items As List(Of ItemPedido)
        Public Property Totales As TotalesPedido
        Public Property Comentarios As List(Of Comentario)
        Public Property Anticipo As Decimal
        Public Property FechaEmision As String
        Public Property HoraEmision As String
        Public Property CondicionesPago As String
    End Class

    ''' <summary>
    ''' Page event hook that iText calls as each page is finished. It is therefore applied to every
    ''' page, including overflow pages created by long product tables.
    ''' </summary>
    Private Class CustomPageEvents
        Inherits PdfPageEventHelper

        Private _watermarkText As String
        Private _pageNumberFont As Font
        Private _watermarkFont As Font

        ''' <summary>
        ''' Both fonts are built once per document rather than on each page. The watermark text is
        ''' the company trade name passed in by CrearPDFDocumento.
        ''' </summary>
        Public Sub New(watermarkText As String)
            _watermarkText = watermarkText
            _pageNumberFont = FontFactory.GetFont("Helvetica", 8, BaseColor.GRAY)
            _watermarkFont = FontFactory.GetFont("Helvetica", 48, Font.BOLD, New BaseColor(240, 240, 240, 180))
        End Sub

        Public Overrides Sub OnEndPage(writer As PdfWriter, document As Document)
            MyBase.OnEndPage(writer, document)

            ' DirectContentUnder is the layer beneath normal page content, so the watermark and
            ' page number never cover table text or cell backgrounds.
            Dim cb As PdfContentByte = writer.DirectContentUnder

            ' Marca de agua diagonal sutil
            cb.BeginText()
            cb.SetFontAndSize(_watermarkFont.BaseFont, 48)
            cb.SetColorFill(New BaseColor(240, 240, 240, 180))
            ' Centered on the page midpoint and rotated 45 degrees. On A4 (595 x 842 points) that
            ' anchor is about (297.5, 421).
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, _watermarkText, document.PageSize.Width / 2, document.PageSize.Height / 2, 45)
            cb.EndText()

            ' Número de página elegante
            cb.BeginText()
            cb.SetFontAndSize(_pageNumberFont.BaseFont, 8)
            cb.SetColorFill(BaseColor.GRAY)
            ' Only the current page number is printed, with no total count. It sits 15 points
            ' below the bottom margin; with the 35-point margin from ConfigurarDocumentoPDF, that
            ' is 20 points above the page edge.
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, _
                             $"Página {writer.PageNumber}", _
                             document.PageSize.Width / 2, document.Bottom - 15, 0)
            cb.EndText()
        End Sub
    End Class

    ''' <summary>
    ''' Returns True only when the PDF file was fully written. Any failure along the way is logged
    ''' and becomes False, including the exception that ObtenerInformacionPedido rethrows.
    ''' </summary>
    Public Function OrdenPDF() As Boolean
        Try
            ' Must run before any section builder, because those read the font fields directly.
            InicializarEstilos()
            Dim empresaInfo As EmpresaInfo = ObtenerInformacionEmpresa()
            ' Terminal and correlative are taken as strings from shared form state. They are later
            ' concatenated into SQL and also passed through CInt, so they are expected to be
            ' numeric.
            Dim pedidoInfo As PedidoInfo = ObtenerInformacionPedido(CStr(Conexion.Lblterminal), CStr(Conexion.LblCorrelativo))
            Dim configPDF As ConfigPDF = ConfigurarDocumentoPDF()
            ' The company RUC must be loaded before this point because it prefixes the file name.
            Dim nombreArchivo As String = GenerarNombreArchivo(pedidoInfo, empresaInfo.RUC)
            ' The destination folder is named after the file itself, so the PDF ends up at
            ' <RutaSunatTempo>\<name>\<name>.pdf. The trailing backslash is required because
            ' CrearPDFDocumento concatenates the folder and file name without Path.Combine.
            Dim carpetaDestino As String = Path.Combine(RutaSunatTempo, nombreArchivo)
            If Not carpetaDestino.EndsWith("\") Then carpetaDestino += "\"
            CrearDirectorioDestino(carpetaDestino)
            Return CrearPDFDocumento(empresaInfo, pedidoInfo, configPDF, carpetaDestino, nombreArchivo)
        Catch ex As Exception
            RegistrarError("OrdenPDF", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every font is Helvetica. Sizes run from 8 (small body) to 22 (main title), and colors come
    ''' from the palette fields, so those fields must already be initialized, which field
    ''' initializers guarantee.
    ''' </summary>
    Private Sub InicializarEstilos()
        Dim fontFamily As String = "Helvetica"
        fontTitleLarge = FontFactory.GetFont(fontFamily, 22, Font.BOLD, primaryColor)
        fontTitleMedium = FontFactory.GetFont(fontFamily, 14, Font.BOLD, darkGray)
        fontTitleSmall = FontFactory.GetFont(fontFamily, 11, Font.BOLD, darkGray)
        fontBody = FontFactory.GetFont(fontFamily, 9, darkGray)
        fontBodySmall = FontFactory.GetFont(fontFamily, 8, BaseColor.DarkGray)
        fontBold = FontFactory.GetFont(fontFamily, 9, Font.BOLD, darkGray)
        fontBoldSmall = FontFactory.GetFont(fontFamily, 8, Font.BOLD, darkGray)
        fontHeader = FontFactory.GetFont(fontFamily, 9, Font.BOLD, BaseColor.WHITE)
        fontTotal = FontFactory.GetFont(fontFamily, 10, Font.BOLD, accentColor)
        fontAccent = FontFactory.GetFont(fontFamily, 9, Font.BOLD, accentColor)
        fontWatermark = FontFactory.GetFont(fontFamily, 48, Font.BOLD, New BaseColor(240, 240, 240, 200))
    End Sub

    ''' <summary>
    ''' Reads a column that may not exist in the table. Both a missing column and a DBNull yield "",
    ''' which lets optional columns such as website or slogan be absent from the schema.
    ''' </summary>
    Private Function ValorOpcional(row As DataRow, columna As String) As String
        If Not row.Table.Columns.Contains(columna) Then Return ""
        If IsDBNull(row(columna)) Then Return ""
        Return row(columna).ToString()
    End Function

    ''' <summary>
    ''' Reads only the first company row. If there is no row or the query fails, the error is logged
    ''' and an empty EmpresaInfo is returned, so callers see Nothing in every field.
    ''' </summary>
    Private Function ObtenerInformacionEmpresa() As EmpresaInfo
        Dim empresaInfo As New EmpresaInfo()
        Try
            Using ds As DataSet = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA LIMIT 1")
                If ds.Tables(0).Rows.Count > 0 Then
                    Dim row As DataRow = ds.Tables(0).Rows(0)
                    empresaInfo.Nombre = row("Nombre").ToString()
                    ' The trade name falls back to the legal name when NomComercial is DBNull.
                    ' Comercial, on the other hand, falls back to "".
                    empresaInfo.NombreComercial = If(Not IsDBNull(row("NomComercial")), row("NomComercial").ToString(), empresaInfo.Nombre)
                    empresaInfo.RUC = row("id").ToString()
                    ' Both address parts are joined with a space. A DBNull part renders as empty,
                    ' which leaves a stray leading or trailing space.
                    empresaInfo.Direccion = $"{row("direccion")} {row("Dir2")}"
                    empresaInfo.Comercial = If(Not IsDBNull(row("NomComercial")), row("NomComercial").ToString(), "")
                    empresaInfo.Telefono = If(Not IsDBNull(row("telefonos")), row("telefonos").ToString(), "")
                    empresaInfo.Email = If(Not IsDBNull(row("email")), row("email").ToString(), "")
                    ' A configured logo path takes priority. Otherwise a fixed Logos\logo.png
                    ' under the application folder is used; whether that file exists is checked
                    ' later in the header builder.
                    empresaInfo.LogoPath = If(String.IsNullOrEmpty(LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logo.png", LogoEmpresaPath)
                    empresaInfo.Website = ValorOpcional(row, "website")
                    empresaInfo.Slogan = ValorOpcional(row, "slogan")
                End If
            End Using
        Catch ex As Exception
            RegistrarError("ObtenerInformacionEmpresa", ex.Message)
        End Try
        Return empresaInfo
    End Function

    ''' <summary>
    ''' Runs four kinds of queries: the header joined with the client, lookups for ubigeo, currency,
    ''' payment terms and prepayments, the item lines, and the comments. Any exception is logged and
    ''' rethrown rather than returning a partial object.
    ''' </summary>
    Private Function ObtenerInformacionPedido(terminal As String, correlativo As String) As PedidoInfo
        Dim pedidoInfo As New PedidoInfo()
        pedidoInfo.Terminal = terminal
        pedidoInfo.Correlativo = correlativo
        pedidoInfo.Items = New List(Of ItemPedido)()
        pedidoInfo.Comentarios = New List(Of Comentario)()
        pedidoInfo.Totales = New TotalesPedido()
        Try
            Dim queryPedido As String = "SELECT ruc, nombre, direccion, id_ubigeo, contacto, telefonos, " &
                                   "CAST(FechaHora AS DATE) AS Fecha, CAST(FechaDespacho AS DATE) AS FechaDespacho, " &
                                   "Tramo2, TIME_FORMAT(fechahora, '%H:%i') AS Hora, id_moneda, id_vendedor, " &
                                   "subtotal, impuestos, descuentos, total, p.id_condpago condiciones_pago " &
                                   " FROM (TBL_PEDIDOH p " &
                                  "INNER JOIN TBL_CLIENTES c ON p.id_cliente = c.ruc) WHERE id_terminal = " & terminal & " AND id_venta = " & correlativo
            ' Only the first matching header row is used. When no row matches, Cliente, Despacho
            ' and Moneda stay Nothing, and the later section builders that dereference them make
            ' CrearPDFDocumento return False.
            Using ds As DataSet = BDTools.CargaDS(queryPedido)
                If ds.Tables(0).Rows.Count > 0 Then
                    Dim row As DataRow = ds.Tables(0).Rows(0)
                    pedidoInfo.Cliente = New ClienteInfo()
                    pedidoInfo.Cliente.RUC = row("ruc").ToString()
                    pedidoInfo.Cliente.Nombre = row("nombre").ToString()
                    pedidoInfo.Cliente.Direccion = row("direccion").ToString()
                    pedidoInfo.Cliente.Contacto = row("contacto").ToString()
                    pedidoInfo.Cliente.Telefono = row("telefonos").ToString()
                    ' Obtener estado del cliente
                    Dim estadoInfo As PerfilClienteHelper.EstadoCliente = PerfilClienteHelper.ObtenerEstadoCliente(
                        pedidoInfo.Cliente.RUC, CInt(terminal), CInt(correlativo))
                    pedidoInfo.Cliente.EstadoCliente = estadoInfo.Etiqueta
                    pedidoInfo.Cliente.EstadoTipo = estadoInfo.Tipo
                    pedidoInfo.Cliente.EsClienteFrecuente = estadoInfo.EsFrecuente
                    ' Spaces are stripped from the ubigeo id before use, so an all-blank id counts
                    ' as empty and skips the lookup, leaving Distrito as Nothing.
                    Dim id_ubigeo = row("id_ubigeo").ToString.Replace(" ", "")
                    If Not String.IsNullOrEmpty(id_ubigeo) Then
                        ' Single quotes are doubled before being embedded in the literal. The
                        ' CONCAT result starts with a space, so Distrito begins with a leading
                        ' blank.
                        pedidoInfo.Cliente.Distrito = Conexion.BuscarDato("SELECT CONCAT(' ', distrito, ' ', provincia, ' ', region, ' ', pais)" & " FROM vw_ubigeo WHERE id = '" & id_ubigeo.Replace("'", "''") & "'", 0)
                    End If
                    ' Dates are shown as dd/MM/yyyy, and a DBNull date becomes "". The hour comes
                    ' already formatted by TIME_FORMAT as 24-hour HH:mm.
                    pedidoInfo.FechaEmision = If(Not IsDBNull(row("Fecha")), Convert.ToDateTime(row("Fecha")).ToString("dd/MM/yyyy"), "")
                    pedidoInfo.HoraEmision = row("Hora").ToString()
                    pedidoInfo.Despacho = New DespachoInfo()
                    pedidoInfo.Despacho.FechaDespacho = If(Not IsDBNull(row("FechaDespacho")), Convert.ToDateTime(row("FechaDespacho")).ToString("dd/MM/yyyy"), "")
                    ' Tramo2 holds the delivery address and district separated by "|". For
                    ' example, "Av. Uno 123|Lima" gives Direccion "Av. Uno 123" and Distrito
                    ' "Lima". A value without "|" leaves both Nothing, and any parts after the
                    ' second are ignored.
                    Dim tramoInfo As String = row("Tramo2").ToString()
                    If Not String.IsNullOrEmpty(tramoInfo) Then
                        Dim partesTramo As String() = tramoInfo.Split("|"c)
                        If partesTramo.Length >= 2 Then
                            pedidoInfo.Despacho.Direccion = partesTramo(0)
                            pedidoInfo.Despacho.Distrito = partesTramo(1)
                        End If
                    End If
                    ' Moneda is always created, but Simbolo and Descripcion stay Nothing when
                    ' id_moneda is empty or not found. Amounts then print with an empty symbol, as
                    ' in " 10.00".
                    pedidoInfo.Moneda = New MonedaInfo()
                    Dim monedaId As String = row("id_moneda").ToString()
                    If Not String.IsNullOrEmpty(monedaId) Then
                        Using monedaDs As DataSet = BDTools.CargaDS("SELECT * FROM tbl_monedas WHERE id = " & monedaId)
                            If monedaDs.Tables(0).Rows.Count > 0 Then
                                pedidoInfo.Moneda.Descripcion = monedaDs.Tables(0).Rows(0)("descripcion").ToString()
                                pedidoInfo.Moneda.Simbolo = monedaDs.Tables(0).Rows(0)("simbolo").ToString()
                                pedidoInfo.Moneda.Codigo = monedaDs.Tables(0).Rows(0)("id").ToString()
                            End If
                        End Using
                    End If
                    pedidoInfo.Vendedor = row("id_vendedor").ToString()
                    ' The payment-terms id is resolved to its description. When the id is empty or
                    ' has no match, CondicionesPago stays Nothing and prints as an empty
                    ' "Condición Pago:" line.
                    Dim condicionesPagoId As String = row("condiciones_pago").ToString()
                    If Not String.IsNullOrEmpty(condicionesPagoId) Then
                        Using condPagoDs As DataSet = BDTools.CargaDS("SELECT * FROM tbl_condpago WHERE id = " & condicionesPagoId)
                            If condPagoDs.Tables(0).Rows.Count > 0 Then
                                pedidoInfo.CondicionesPago = condPagoDs.Tables(0).Rows(0)("Descripcion").ToString()
                            End If
                        End Using
                    End If
                    ' Header totals default to 0 when DBNull. These are the stored figures; only
                    ' Descuentos can be raised later by the product table builder.
                    pedidoInfo.Totales.Subtotal = If(Not IsDBNull(row("subtotal")), CDec(row("subtotal")), 0)
                    pedidoInfo.Totales.Impuestos = If(Not IsDBNull(row("impuestos")), CDec(row("impuestos")), 0)
                    pedidoInfo.Totales.Descuentos = If(Not IsDBNull(row("descuentos")), CDec(row("descuentos")), 0)
                    pedidoInfo.Totales.Total = If(Not IsDBNull(row("total")), CDec(row("total")), 0)
                    ' Calcular anticipo
                    Dim anticipoStr As String = Conexion.BuscarDato(
                        "SELECT IFNULL((SELECT SUM(Monto) FROM tbl_pagoacuenta WHERE id_terminal = " & terminal & " AND pedido = " & correlativo & "), 0)", 0)
                    ' IFNULL makes the query yield 0 when the order has no prepayment rows, so the
                    ' Anticipo section is skipped in that case.
                    pedidoInfo.Anticipo = CDec(anticipoStr)
                End If
            End Using
            ' The CASE maps flag 'P' to 'A', so regular products sort before every other flag (B,
            ' R, V), then by SECU_PADRE and secuencia. The product table relies on this order to
            ' insert its separator row at most once.
            Dim queryDetalle As String = "SELECT * FROM vw_detallepedido WHERE serie = " & terminal & " AND documento = " & correlativo & " AND flag IN ('P','B','R','V') ORDER BY CASE WHEN FLAG = 'P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE, secuencia"
            Using ds As DataSet = BDTools.CargaDS(queryDetalle)
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim item As New ItemPedido()
                    item.Codigo = row("id_Articulo").ToString()
                    item.Descripcion = row("DESCRIPCION").ToString()
                    item.Observaciones = row("observaciones").ToString()
                    ' A DBNull in any numeric column throws here, and no PDF is written for the
                    ' order.
                    item.Cantidad = CDec(row("Cantidad"))
                    item.PrecioUnitario = CDec(row("precioO"))
                    item.PorcentajeDescuento = CDec(row("porc_descuento"))
                    item.PrecioFinal = CDec(row("precio"))
                    item.Total = CDec(row("Importe"))
                    item.Tipo = row("flag").ToString()
                    pedidoInfo.Items.Add(item)
                Next
            End Using
            ' Comments are loaded in the order the query returns them. An empty result simply
            ' leaves the list empty, and the comments section is then omitted.
            Dim queryComentarios As String = "SELECT item, comentarios FROM tbl_pedidoc WHERE id_terminal = " & terminal & " AND id_venta = " & correlativo
            Using ds As DataSet = BDTools.CargaDS(queryComentarios)
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim comentario As New Comentario()
                    comentario.Item = row("item").ToString()
                    comentario.Texto = row("comentarios").ToString()
                    pedidoInfo.Comentarios.Add(comentario)
                Next
            End Using
        Catch ex As Exception
            ' Errors are logged and passed on, so OrdenPDF returns False instead of rendering a
            ' partly filled PedidoInfo.
            RegistrarError("ObtenerInformacionPedido", ex.Message)
            Throw
        End Try
        Return pedidoInfo
    End Function

    ''' <summary>
    ''' These margins replace the ConfigPDF defaults. The bottom margin of 35 also fixes where
    ''' CustomPageEvents places the page number.
    ''' </summary>
    Private Function ConfigurarDocumentoPDF() As ConfigPDF
        Return New ConfigPDF() With {
            .MargenIzquierdo = 30,
            .MargenDerecho = 30,
            .MargenSuperior = 30,
            .MargenInferior = 35
        }
    End Function

    Private Sub CrearDirectorioDestino(ruta As String)
        If Not Directory.Exists(ruta) Then Directory.CreateDirectory(ruta)
    End Sub

    ''' <summary>
    ''' Pads the terminal to 4 digits and the correlative to 7. For example, company "R", terminal
    ''' "1" and correlative "45" give "R-PD-0001-0000045". PadLeft never truncates, so longer values
    ''' pass through unchanged.
    ''' </summary>
    Private Function GenerarNombreArchivo(pedidoInfo As PedidoInfo, empresaRUC As String) As String
        Return $"{empresaRUC}-PD-{pedidoInfo.Terminal.PadLeft(4, "0"c)}-{pedidoInfo.Correlativo.PadLeft(7, "0"c)}"
    End Function

    Private Function CrearPDFDocumento(empresaInfo As EmpresaInfo, pedidoInfo As PedidoInfo, configPDF As ConfigPDF,
                            carpetaTemporal As String, nombreArchivo As String) As Boolean
        Try
            ' carpetaTemporal already ends with a backslash, as guaranteed by OrdenPDF, so plain
            ' concatenation forms a valid path.
            Dim pdfPath As String = carpetaTemporal & nombreArchivo & ".pdf"
            ' The file is opened with FileShare.None. If it is already open elsewhere, this
            ' throws and the method returns False. Closing the document leaves the stream open, so
            ' the Using closes it.
            Using fs As New FileStream(pdfPath, FileMode.Create, FileAccess.Write, FileShare.None),
                  pdfDoc As New Document(PageSize.A4, configPDF.MargenIzquierdo, configPDF.MargenDerecho,
                                       configPDF.MargenSuperior, configPDF.MargenInferior)
                Dim writer As PdfWriter = PdfWriter.GetInstance(pdfDoc, fs)
                Dim eventHandler As New CustomPageEvents(empresaInfo.NombreComercial)
                ' The page event must be attached before Open so it fires for the first page as
                ' well.
                writer.PageEvent = eventHandler
                ' Document metadata is added before Open, which is when iText starts the first
                ' page and writes the document information.
                AgregarMetadatos(pdfDoc, empresaInfo, pedidoInfo)
                pdfDoc.Open()
                ' The section order matters. CrearTablaProductosProfesional may raise
                ' Totales.Descuentos, and CrearSeccionTotalesProfesional reads it, so the table
                ' must run first. The footer comes last because it flows right after the previous
                ' content rather than being pinned to the page bottom.
                CrearEncabezadoProfesional(pdfDoc, empresaInfo, pedidoInfo)
                CrearSeccionInformacionProfesional(pdfDoc, pedidoInfo)
                CrearTablaProductosProfesional(pdfDoc, pedidoInfo)
                CrearSeccionTotalesProfesional(pdfDoc, pedidoInfo)
                CrearSeccionComentariosProfesional(pdfDoc, pedidoInfo)
                CrearPiePaginaProfesional(pdfDoc, empresaInfo, pedidoInfo)
                pdfDoc.Close()
                Return True
            End Using
        Catch ex As Exception
            RegistrarError("CrearPDFDocumento", ex.Message)
            Return False
        End Try
    End Function

    Private Sub AgregarMetadatos(pdfDoc As Document, empresaInfo As EmpresaInfo, pedidoInfo As PedidoInfo)
        ' The title pads the terminal to 3 digits, while the file name uses 4. For example,
        ' terminal "1" and correlative "45" give "001-0000045" here.
        pdfDoc.AddTitle($"Orden de Pedido {pedidoInfo.Terminal.PadLeft(3, "0"c)}-{pedidoInfo.Correlativo.PadLeft(7, "0"c)}")
        pdfDoc.AddSubject($"Orden de Pedido - {empresaInfo.Nombre}")
        ' Reads pedidoInfo.Cliente.Nombre. This is the first place that fails when the order
        ' header was not found.
        pdfDoc.AddKeywords($"Pedido, Orden, {empresaInfo.Nombre}, {pedidoInfo.Cliente.Nombre}")
        pdfDoc.AddAuthor(empresaInfo.Nombre)
        pdfDoc.AddCreator("Sistema de Gestión Comercial")
        pdfDoc.AddCreationDate()
    End Sub

    ''' <summary>
    ''' A two-column table split 40/60: the logo or trade name on the left, and the title, order
    ''' number and date on the right, followed by a full-width rule.
    ''' </summary>
    Private Sub CrearEncabezadoProfesional(pdfDoc As Document, empresaInfo As EmpresaInfo, pedidoInfo As PedidoInfo)
        Dim headerTable As New PdfPTable(2)
        headerTable.WidthPercentage = 100
        headerTable.SetWidths(New Single() {40, 60})
        headerTable.DefaultCell.Border = Rectangle.NO_BORDER
        headerTable.SpacingAfter = 10

        Dim logoCell As New PdfPCell()
        logoCell.Border = Rectangle.NO_BORDER
        logoCell.VerticalAlignment = Element.ALIGN_MIDDLE
        ' Three outcomes are possible. If the logo loads, it is shown with the slogan. If the logo
        ' file is missing, the uppercase trade name is shown with the slogan. If the file exists
        ' but fails to load, the uppercase trade name is shown without the slogan.
        If File.Exists(empresaInfo.LogoPath) Then
            Try
                Dim logo As Image = Image.GetInstance(empresaInfo.LogoPath)
                ' ScaleToFit keeps the aspect ratio while fitting the image inside a 180 x 60
                ' point box. For example, a 600 x 100 image becomes 180 x 30.
                logo.ScaleToFit(180, 60)
                logoCell.AddElement(logo)
                If Not String.IsNullOrEmpty(empresaInfo.Slogan) Then
                    Dim sloganParrafo As New Paragraph(empresaInfo.Slogan,
                        FontFactory.GetFont("Helvetica", 8, BaseColor.GRAY))
                    logoCell.AddElement(sloganParrafo)
                End If
            Catch ex As Exception
                Dim nombreComercialParrafo As New Paragraph(empresaInfo.NombreComercial.ToUpper(), fontTitleMedium)
                logoCell.AddElement(nombreComercialParrafo)
            End Try
        Else
            Dim nombreComercialParrafo As New Paragraph(empresaInfo.NombreComercial.ToUpper(), fontTitleMedium)
            logoCell.AddElement(nombreComercialParrafo)
            If Not String.IsNullOrEmpty(empresaInfo.Slogan) Then
                Dim sloganParrafo As New Paragraph(empresaInfo.Slogan,
                    FontFactory.GetFont("Helvetica", 8, BaseColor.GRAY))
                logoCell.AddElement(sloganParrafo)
            End If
        End If
        headerTable.AddCell(logoCell)

        Dim infoEmpresaCell As New PdfPCell()
        infoEmpresaCell.Border = Rectangle.NO_BORDER
        infoEmpresaCell.HorizontalAlignment = Element.ALIGN_RIGHT
        infoEmpresaCell.VerticalAlignment = Element.ALIGN_MIDDLE

        ' Uses the same 3- and 7-digit padding as the PDF title, so the printed number matches the
        ' metadata.
        Dim numeroCorrelativo As String = $"{pedidoInfo.Terminal.PadLeft(3, "0"c)}-{pedidoInfo.Correlativo.PadLeft(7, "0"c)}"
        Dim tituloPrincipal As New Paragraph("ORDEN DE PEDIDO", fontTitleLarge)
        tituloPrincipal.Alignment = Element.ALIGN_RIGHT
        Dim numeroParrafo As New Paragraph($"Nº: {numeroCorrelativo}",
            FontFactory.GetFont("Helvetica", 16, Font.BOLD, secondaryColor))
        numeroParrafo.Alignment = Element.ALIGN_RIGHT
        Dim fechaParrafo As New Paragraph($"Fecha: {pedidoInfo.FechaEmision} {pedidoInfo.HoraEmision}", fontBody)
        fechaParrafo.Alignment = Element.ALIGN_RIGHT
        infoEmpresaCell.AddElement(tituloPrincipal)
        infoEmpresaCell.AddElement(numeroParrafo)
        infoEmpresaCell.AddElement(fechaParrafo)
        headerTable.AddCell(infoEmpresaCell)
        pdfDoc.Add(headerTable)
        ' The arguments are a line width of 1.5 points, 100 percent of the page width, and an
        ' 8-point vertical offset.
        Dim linea As New iTextSharp.text.pdf.draw.LineSeparator(1.5F, 100, primaryColor, Element.ALIGN_CENTER, 8)
        pdfDoc.Add(linea)
    End Sub

    ''' <summary>
    ''' A two-column table split 50/50: client data on the left, and seller, currency, payment terms
    ''' and delivery on the right. Both boxes share the same gray background and a thicker
    ''' primary-colored bottom border.
    ''' </summary>
    Private Sub CrearSeccionInformacionProfesional(pdfDoc As Document, pedidoInfo As PedidoInfo)
        Dim infoTable As New PdfPTable(2)
        infoTable.WidthPercentage = 100
        infoTable.SetWidths(New Single() {50, 50})
        infoTable.SpacingBefore = 15
        infoTable.SpacingAfter = 15

        ' Información del Cliente
        Dim clienteCell As New PdfPCell()
        clienteCell.Border = Rectangle.NO_BORDER
        clienteCell.Padding = 10
        clienteCell.BackgroundColor = lightGray
        clienteCell.BorderWidth = 1
        clienteCell.BorderColor = mediumGray
        clienteCell.BorderWidthBottom = 2
        clienteCell.BorderColorBottom = primaryColor

        Dim tituloCliente As New Paragraph("INFORMACIÓN DEL CLIENTE", fontTitleSmall)
        clienteCell.AddElement(tituloCliente)

        ' Badge de estado del cliente
        If Not String.IsNullOrEmpty(pedidoInfo.Cliente.EstadoCliente) Then
            Dim badgeColor As BaseColor
            ' The badge color depends on EstadoTipo: green for "nuevo", blue for "frecuente",
            ' amber for "regresa", teal for "recurrente", and slate for any other value. The badge
            ' itself appears only when a status label exists.
            Select Case pedidoInfo.Cliente.EstadoTipo
                Case "nuevo" : badgeColor = New BaseColor(22, 163, 74)
                Case "frecuente" : badgeColor = New BaseColor(37, 99, 235)
                Case "regresa" : badgeColor = New BaseColor(217, 119, 6)
                Case "recurrente" : badgeColor = New BaseColor(13, 148, 136)
                Case Else : badgeColor = New BaseColor(100, 116, 139)
            End Select
            Dim badgeFont As New Font(Font.HELVETICA, 7.5F, Font.BOLD, BaseColor.WHITE)
            Dim badgeChunk As New Chunk("  " & pedidoInfo.Cliente.EstadoCliente & "  ", badgeFont)
            ' The padding around the badge background is given as left, bottom, right and top. The
            ' extra top padding makes up for the text baseline so the pill looks vertically
            ' centered.
            badgeChunk.SetBackground(badgeColor, 1.5F, 1.5F, 1.5F, 3.5F)
            Dim badgeParrafo As New Paragraph(badgeChunk)
            badgeParrafo.SpacingBefore = 4
            badgeParrafo.SpacingAfter = 4
            clienteCell.AddElement(badgeParrafo)
        End If

        ' The client name and RUC are always printed. Address, district, phone and contact are
        ' added only when non-empty, so no blank labelled lines appear.
        Dim clienteInfo As New StringBuilder()
        clienteInfo.AppendLine(pedidoInfo.Cliente.Nombre.ToUpper())
        clienteInfo.AppendLine($"RUC: {pedidoInfo.Cliente.RUC}")
        If Not String.IsNullOrEmpty(pedidoInfo.Cliente.Direccion) Then
            clienteInfo.AppendLine(pedidoInfo.Cliente.Direccion)
        End If
        If Not String.IsNullOrEmpty(pedidoInfo.Cliente.Distrito) Then
            clienteInfo.AppendLine(pedidoInfo.Cliente.Distrito)
        End If
        If Not String.IsNullOrEmpty(pedidoInfo.Cliente.Telefono) Then
            clienteInfo.AppendLine($"Tel: {pedidoInfo.Cliente.Telefono}")
        End If
        If Not String.IsNullOrEmpty(pedidoInfo.Cliente.Contacto) Then
            clienteInfo.AppendLine($"Contacto: {pedidoInfo.Cliente.Contacto}")
        End If

        Dim clienteParrafo As New Paragraph(clienteInfo.ToString(), fontBody)
        clienteCell.AddElement(clienteParrafo)
        infoTable.AddCell(clienteCell)

        ' Información Adicional
        Dim adicionalCell As New PdfPCell()
        adicionalCell.Border = Rectangle.NO_BORDER
        adicionalCell.Padding = 10
        adicionalCell.BackgroundColor = lightGray
        adicionalCell.BorderWidth = 1
        adicionalCell.BorderColor = mediumGray
        adicionalCell.BorderWidthBottom = 2
        adicionalCell.BorderColorBottom = primaryColor

        Dim tituloAdicional As New Paragraph("INFORMACIÓN ADICIONAL", fontTitleSmall)
        adicionalCell.AddElement(tituloAdicional)

        ' Seller, currency and payment terms are always printed, even when empty, so their labels
        ' always appear.
        Dim adicionalInfo As New StringBuilder()
        adicionalInfo.AppendLine($"Vendedor: {pedidoInfo.Vendedor}")
        adicionalInfo.AppendLine($"Moneda: {pedidoInfo.Moneda.Descripcion}")
        adicionalInfo.AppendLine($"Condición Pago: {pedidoInfo.CondicionesPago}")

        If Not String.IsNullOrEmpty(pedidoInfo.Despacho.FechaDespacho) Then
            adicionalInfo.AppendLine($"Fecha Despacho: {pedidoInfo.Despacho.FechaDespacho}")
        End If
        ' The delivery block appears only when Tramo2 gave an address. The district is printed
        ' only under that address.
        If Not String.IsNullOrEmpty(pedidoInfo.Despacho.Direccion) Then
            adicionalInfo.AppendLine("Dirección de Despacho:")
            adicionalInfo.AppendLine(pedidoInfo.Despacho.Direccion)
            If Not String.IsNullOrEmpty(pedidoInfo.Despacho.Distrito) Then
                adicionalInfo.AppendLine(pedidoInfo.Despacho.Distrito)
            End If
        End If

        Dim adicionalParrafo As New Paragraph(adicionalInfo.ToString(), fontBody)
        adicionalCell.AddElement(adicionalParrafo)
        infoTable.AddCell(adicionalCell)
        pdfDoc.Add(infoTable)
    End Sub

    ''' <summary>
    ''' Builds the item table with seven columns. While doing so, it sums the per-line discounts so
    ''' that Totales.Descuentos can be raised when the stored value is lower.
    ''' </summary>
    Private Sub CrearTablaProductosProfesional(pdfDoc As Document, pedidoInfo As PedidoInfo)
        Dim productosTable As New PdfPTable(7)
        productosTable.WidthPercentage = 100
        ' Relative widths out of 100: number, description, observations, quantity, unit price,
        ' discount and total. Description and observations take 55 of the 100.
        productosTable.SetWidths(New Single() {6, 33, 22, 9, 10, 10, 10})
        productosTable.SpacingBefore = 10
        productosTable.SpacingAfter = 15

        ' Encabezados
        Dim encabezados As String() = {"#", "DESCRIPCIÓN", "OBSERVACIONES", "CANT.", "P.UNIT.", "DSCTO", "TOTAL"}
        For Each encabezado As String In encabezados
            Dim cell As New PdfPCell(New Phrase(encabezado, fontHeader))
            cell.BackgroundColor = primaryColor
            cell.HorizontalAlignment = Element.ALIGN_CENTER
            cell.VerticalAlignment = Element.ALIGN_MIDDLE
            cell.Padding = 8
            cell.Border = Rectangle.NO_BORDER
            cell.BorderWidthRight = 1
            cell.BorderColorRight = BaseColor.WHITE
            productosTable.AddCell(cell)
        Next

        ' Productos
        Dim index As Integer = 1
        ' Accumulates (PrecioUnitario - PrecioFinal) * Cantidad over every discounted line.
        Dim totalDescuentosCalculado As Decimal = 0

        For i As Integer = 0 To pedidoInfo.Items.Count - 1
            Dim item As ItemPedido = pedidoInfo.Items(i)

            ' Separador de productos bonificados
            If item.Tipo <> "P" AndAlso i > 0 AndAlso pedidoInfo.Items(i - 1).Tipo = "P" Then
                ' The separator row marks the first non-'P' item that directly follows a 'P' item.
                ' Thanks to the ORDER BY in ObtenerInformacionPedido, that transition happens once
                ' at most, and never when the list contains only 'P' items or no 'P' items.
                Dim separadorCell As New PdfPCell(New Phrase("PRODUCTOS BONIFICADOS",
                    FontFactory.GetFont("Helvetica", 9, Font.BOLD, BaseColor.WHITE)))
                ' Spans all seven columns so the separator occupies a full row of its own without
                ' shifting the cell grid.
                separadorCell.Colspan = 7
                separadorCell.HorizontalAlignment = Element.ALIGN_CENTER
                separadorCell.BackgroundColor = New BaseColor(52, 152, 219)
                separadorCell.Padding = 6
                separadorCell.Border = Rectangle.NO_BORDER
                productosTable.AddCell(separadorCell)
            End If

            ' Zebra striping
            Dim bgColor As BaseColor = If(i Mod 2 = 0, BaseColor.WHITE, veryLightGray)

            ' N°
            Dim numCell As New PdfPCell(New Phrase(index.ToString(),
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, darkGray)))
            ' The stripe color follows the item position i: even positions are white and odd ones
            ' very light gray. The separator row does not affect the alternation.
            numCell.BackgroundColor = bgColor
            numCell.HorizontalAlignment = Element.ALIGN_CENTER
            numCell.VerticalAlignment = Element.ALIGN_MIDDLE
            numCell.Padding = 6
            numCell.Border = Rectangle.NO_BORDER
            productosTable.AddCell(numCell)

            ' Descripción
            Dim descripcion As String = $"{item.Codigo} - {item.Descripcion}"
            ' Code and description are joined as "CODE - Description". An empty code still leaves
            ' the " - " prefix.
            Dim descCell As New PdfPCell(New Phrase(descripcion, fontBody))
            descCell.BackgroundColor = bgColor
            descCell.VerticalAlignment = Element.ALIGN_MIDDLE
            descCell.Padding = 6
            descCell.Border = Rectangle.NO_BORDER
            productosTable.AddCell(descCell)

            ' Observaciones
            Dim observ As String = item.Observaciones
            Dim observCell As New PdfPCell(New Phrase(observ, fontBodySmall))
            observCell.BackgroundColor = bgColor
            observCell.VerticalAlignment = Element.ALIGN_MIDDLE
            observCell.Padding = 6
            observCell.Border = Rectangle.NO_BORDER
            productosTable.AddCell(observCell)

            ' Cantidad
            Dim cantCell As New PdfPCell(New Phrase(Format(item.Cantidad, "##,##0"),
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, darkGray)))
            ' Quantity uses the "##,##0" format, so any fractional part is not shown. For example,
            ' 1500 prints as "1,500".
            cantCell.BackgroundColor = bgColor
            cantCell.HorizontalAlignment = Element.ALIGN_CENTER
            cantCell.VerticalAlignment = Element.ALIGN_MIDDLE
            cantCell.Padding = 6
            cantCell.Border = Rectangle.NO_BORDER
            productosTable.AddCell(cantCell)

            ' Precio Unitario con precio final en segunda linea si hay descuento
            Dim precioTexto As String
            ' When a discount exists, the cell shows the list price on the first line and "→" the
            ' final price on the second, so discounted lines take two text lines.
            If item.PorcentajeDescuento > 0 Then
                precioTexto = $"{pedidoInfo.Moneda.Simbolo} {Format(item.PrecioUnitario, "##,##0.00")}" & vbCrLf &
                              $"→ {pedidoInfo.Moneda.Simbolo} {Format(item.PrecioFinal, "##,##0.00")}"
            Else
                precioTexto = $"{pedidoInfo.Moneda.Simbolo} {Format(item.PrecioUnitario, "##,##0.00")}"
            End If
            Dim precioCell As New PdfPCell(New Phrase(precioTexto,
                FontFactory.GetFont("Helvetica", 8, Font.BOLD, darkGray)))
            precioCell.BackgroundColor = bgColor
            precioCell.HorizontalAlignment = Element.ALIGN_RIGHT
            precioCell.VerticalAlignment = Element.ALIGN_MIDDLE
            precioCell.Padding = 6
            precioCell.Border = Rectangle.NO_BORDER
            productosTable.AddCell(precioCell)

            ' Descuento
            Dim descSimbolo As String = "—"
            Dim colorDescuento As BaseColor = mediumGray
            If item.PorcentajeDescuento > 0 Then
                ' Per-line discount amount. For example, a unit price of 10.00, a final price of
                ' 8.50 and a quantity of 4 give (10.00 - 8.50) * 4 = 6.00, shown together with the
                ' stored percentage, e.g. "(15.0%)".
                Dim descCalculado As Decimal = (item.PrecioUnitario - item.PrecioFinal) * item.Cantidad
                descSimbolo = $"{pedidoInfo.Moneda.Simbolo} {Format(descCalculado, "##,##0.00")}" & vbCrLf &
                              $"({Format(item.PorcentajeDescuento, "##0.0")}%)"
                colorDescuento = New BaseColor(46, 125, 50)
                totalDescuentosCalculado += descCalculado
            End If
            Dim descImporte As New PdfPCell(New Phrase(descSimbolo,
                FontFactory.GetFont("Helvetica", 8, Font.BOLD, colorDescuento)))
            descImporte.BackgroundColor = bgColor
            descImporte.HorizontalAlignment = Element.ALIGN_RIGHT
            descImporte.VerticalAlignment = Element.ALIGN_MIDDLE
            descImporte.Padding = 6
            descImporte.Border = Rectangle.NO_BORDER
            productosTable.AddCell(descImporte)

            ' Total
            Dim totalCell As New PdfPCell(New Phrase(
                $"{pedidoInfo.Moneda.Simbolo} {Format(item.Total, "##,##0.00")}",
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, darkGray)))
            totalCell.BackgroundColor = bgColor
            totalCell.HorizontalAlignment = Element.ALIGN_RIGHT
            totalCell.VerticalAlignment = Element.ALIGN_MIDDLE
            totalCell.Padding = 6
            totalCell.Border = Rectangle.NO_BORDER
            productosTable.AddCell(totalCell)

            ' Numbering continues across the separator, so bonus items keep counting from the
            ' regular items.
            index += 1
        Next

        pdfDoc.Add(productosTable)

        ' The stored discount is replaced only when the recomputed sum is larger. For example, a
        ' stored 5.00 against line discounts summing to 6.00 becomes 6.00. This changes the shared
        ' pedidoInfo that the totals section reads next.
        If totalDescuentosCalculado > pedidoInfo.Totales.Descuentos Then
            pedidoInfo.Totales.Descuentos = totalDescuentosCalculado
        End If

        ' Línea separadora profesional
        Dim linea As New iTextSharp.text.pdf.draw.LineSeparator(0.5F, 100, mediumGray, Element.ALIGN_CENTER, 5)
        pdfDoc.Add(linea)
    End Sub

    ''' <summary>
    ''' A 40%-wide, right-aligned totals block. When a discount exists, it expands the subtotal into
    ''' gross, discount and net lines. An optional prepayment block follows, showing the outstanding
    ''' balance.
    ''' </summary>
    Private Sub CrearSeccionTotalesProfesional(pdfDoc As Document, pedidoInfo As PedidoInfo)
        Dim totalesTable As New PdfPTable(2)
        totalesTable.WidthPercentage = 40
        totalesTable.HorizontalAlignment = Element.ALIGN_RIGHT
        totalesTable.SetWidths(New Single() {55, 45})
        totalesTable.SpacingBefore = 15
        totalesTable.SpacingAfter = 5

        Dim lineaSinDescuentosMenudo As Boolean = pedidoInfo.Totales.Descuentos > 0

        ' Fila: Subtotal (sin incluir impuestos)
        ' Calcular descuentos menudo proporcionales para mostrar el subtotal sin descuento
        Dim descuentosMenudo As Decimal = 0
        If lineaSinDescuentosMenudo Then
            ' The stored discount is treated as tax-inclusive and converted to a pre-tax amount.
            ' For example, Subtotal 100 and Impuestos 18 give a ratio of 118 / 100 = 1.18, so a
            ' discount of 11.80 becomes 10.00. With Subtotal at 0 or less, the ratio falls back to
            ' 1 and the discount is used as-is.
            Dim totalLineas As Decimal = pedidoInfo.Totales.Subtotal + pedidoInfo.Totales.Impuestos
            Dim ratioBase As Decimal = If(pedidoInfo.Totales.Subtotal > 0, totalLineas / pedidoInfo.Totales.Subtotal, 1)
            descuentosMenudo = If(ratioBase > 0, pedidoInfo.Totales.Descuentos / ratioBase, pedidoInfo.Totales.Descuentos)
        End If

        ' The gross subtotal adds the pre-tax discount back. In the example, 100 + 10.00 = 110.00,
        ' so the rows read "Subtotal 110.00", "Descuento -10.00" and "Valor venta 100.00".
        Dim subtotalBruto As Decimal = pedidoInfo.Totales.Subtotal + descuentosMenudo

        If lineaSinDescuentosMenudo Then
            AgregarFilaTotal(totalesTable, "Subtotal:", $"{pedidoInfo.Moneda.Simbolo} {Format(subtotalBruto, "##,##0.00")}", fontBody, fontBody)
            AgregarFilaTotal(totalesTable, "Descuento:", $"-{pedidoInfo.Moneda.Simbolo} {Format(descuentosMenudo, "##,##0.00")}",
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, successColor),
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, successColor))
            AgregarFilaTotal(totalesTable, "Valor venta:", $"{pedidoInfo.Moneda.Simbolo} {Format(pedidoInfo.Totales.Subtotal, "##,##0.00")}",
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, darkGray),
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, darkGray))
        Else
            AgregarFilaTotal(totalesTable, "Subtotal:", $"{pedidoInfo.Moneda.Simbolo} {Format(pedidoInfo.Totales.Subtotal, "##,##0.00")}", fontBody, fontBody)
        End If

        ' The tax and TOTAL rows always print the stored header values. They are not recomputed
        ' from the lines shown above them.
        AgregarFilaTotal(totalesTable, "Impuestos:", $"{pedidoInfo.Moneda.Simbolo} {Format(pedidoInfo.Totales.Impuestos, "##,##0.00")}", fontBody, fontBody)

        ' Separador
        Dim separadorCell As New PdfPCell()
        separadorCell.Colspan = 2
        ' FixedHeight of 1 turns this colored, borderless cell into a 1-point rule across both
        ' columns.
        separadorCell.FixedHeight = 1
        separadorCell.BackgroundColor = primaryColor
        separadorCell.Border = Rectangle.NO_BORDER
        separadorCell.PaddingTop = 5
        separadorCell.PaddingBottom = 5
        totalesTable.AddCell(separadorCell)

        ' Fila: Total
        AgregarFilaTotal(totalesTable, "TOTAL:", $"{pedidoInfo.Moneda.Simbolo} {Format(pedidoInfo.Totales.Total, "##,##0.00")}",
            FontFactory.GetFont("Helvetica", 12, Font.BOLD, primaryColor),
            FontFactory.GetFont("Helvetica", 12, Font.BOLD, accentColor))

        pdfDoc.Add(totalesTable)

        ' Si hay anticipo, mostrar sección de pago a cuenta
        If pedidoInfo.Anticipo > 0 Then
            pdfDoc.Add(New Paragraph(" "))

            Dim anticipoTable As New PdfPTable(2)
            anticipoTable.WidthPercentage = 40
            anticipoTable.HorizontalAlignment = Element.ALIGN_RIGHT
            anticipoTable.SetWidths(New Single() {55, 45})
            anticipoTable.SpacingBefore = 5
            anticipoTable.SpacingAfter = 10

            ' The balance is the stored total minus the summed prepayments. For example, a total
            ' of 118.00 and a prepayment of 50.00 leave 68.00, which may be negative when the
            ' customer overpaid.
            Dim saldoPendiente As Decimal = pedidoInfo.Totales.Total - pedidoInfo.Anticipo

            ' Fila: Anticipo
            AgregarFilaTotal(anticipoTable, "Anticipo:", $"{pedidoInfo.Moneda.Simbolo} {Format(pedidoInfo.Anticipo, "##,##0.00")}",
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, darkGray),
                FontFactory.GetFont("Helvetica", 9, Font.BOLD, darkGray))

            ' Separador fino
            Dim separadorAnticipo As New PdfPCell()
            separadorAnticipo.Colspan = 2
            separadorAnticipo.FixedHeight = 1
            separadorAnticipo.BackgroundColor = mediumGray
            separadorAnticipo.Border = Rectangle.NO_BORDER
            separadorAnticipo.PaddingTop = 3
            separadorAnticipo.PaddingBottom = 3
            anticipoTable.AddCell(separadorAnticipo)

            ' Fila: Saldo Pendiente (destacado)
            Dim saldoBgColor As BaseColor = If(saldoPendiente > 0, New BaseColor(255, 243, 205), New BaseColor(212, 237, 218))
            ' A positive balance is drawn in amber tones. A zero or negative balance uses green
            ' tones.
            Dim saldoTextColor As BaseColor = If(saldoPendiente > 0, New BaseColor(133, 100, 4), successColor)
            AgregarFilaTotal(anticipoTable, "SALDO PENDIENTE:", $"{pedidoInfo.Moneda.Simbolo} {Format(saldoPendiente, "##,##0.00")}",
                FontFactory.GetFont("Helvetica", 10, Font.BOLD, saldoTextColor),
                FontFactory.GetFont("Helvetica", 10, Font.BOLD, saldoTextColor),
                saldoBgColor)

            pdfDoc.Add(anticipoTable)

            ' Texto explicativo debajo
            Dim notaAnticipo As New Paragraph()
            ' Three notes are possible. A positive balance cites FechaDespacho as the due date.
            ' Exactly zero says the order is fully paid. A negative balance reports a credit in
            ' the customer's favor.
            If saldoPendiente > 0 Then
                notaAnticipo = New Paragraph($"* Importe pendiente de pago. Fecha límite: {pedidoInfo.Despacho.FechaDespacho}",
                    FontFactory.GetFont("Helvetica", 7, BaseColor.GRAY))
            ElseIf saldoPendiente = 0 Then
                notaAnticipo = New Paragraph("* Pedido completamente pagado.",
                    FontFactory.GetFont("Helvetica", 7, successColor))
            Else
                notaAnticipo = New Paragraph("* El anticipo excede el total. Crédito a favor del cliente.",
                    FontFactory.GetFont("Helvetica", 7, successColor))
            End If
            notaAnticipo.Alignment = Element.ALIGN_RIGHT
            notaAnticipo.SpacingBefore = 2
            pdfDoc.Add(notaAnticipo)
        End If
    End Sub

    ''' <summary>
    ''' Appends one label cell and one value cell, both right-aligned, so each call fills exactly
    ''' one row of a two-column table. The optional background color is applied to both cells.
    ''' </summary>
    Private Sub AgregarFilaTotal(tabla As PdfPTable, etiqueta As String, valor As String,
                                 fuenteEtiqueta As Font, fuenteValor As Font, Optional colorFondo As BaseColor = Nothing)
        Dim labelCell As New PdfPCell(New Phrase(etiqueta, fuenteEtiqueta))
        labelCell.Border = Rectangle.NO_BORDER
        labelCell.HorizontalAlignment = Element.ALIGN_RIGHT
        labelCell.Padding = 5
        If colorFondo IsNot Nothing Then
            labelCell.BackgroundColor = colorFondo
        End If
        tabla.AddCell(labelCell)
        Dim valorCell As New PdfPCell(New Phrase(valor, fuenteValor))
        valorCell.Border = Rectangle.NO_BORDER
        valorCell.HorizontalAlignment = Element.ALIGN_RIGHT
        valorCell.Padding = 5
        If colorFondo IsNot Nothing Then
            valorCell.BackgroundColor = colorFondo
        End If
        tabla.AddCell(valorCell)
    End Sub

    Private Sub CrearSeccionComentariosProfesional(pdfDoc As Document, pedidoInfo As PedidoInfo)
        ' The whole block, including its title, is skipped when there are no comments.
        If pedidoInfo.Comentarios.Count > 0 Then
            pdfDoc.Add(New Paragraph(" "))
            Dim comentariosTable As New PdfPTable(1)
            comentariosTable.WidthPercentage = 100
            comentariosTable.SpacingBefore = 10
            comentariosTable.SpacingAfter = 10

            Dim tituloCell As New PdfPCell(New Phrase("OBSERVACIONES ADICIONALES",
                FontFactory.GetFont("Helvetica", 10, Font.BOLD, BaseColor.WHITE)))
            tituloCell.BackgroundColor = primaryColor
            tituloCell.Border = Rectangle.NO_BORDER
            tituloCell.Padding = 8
            comentariosTable.AddCell(tituloCell)

            For Each comentario As Comentario In pedidoInfo.Comentarios
                ' A comment with an item reference is printed as "item: text", for example "3:
                ' Entregar en puerta". Without one, only the text is printed. Each entry gets a
                ' bullet.
                Dim texto As String = If(String.IsNullOrEmpty(comentario.Item), comentario.Texto,
                    $"{comentario.Item}: {comentario.Texto}")
                Dim cell As New PdfPCell(New Phrase($"• {texto}", fontBody))
                cell.Border = Rectangle.NO_BORDER
                cell.Padding = 8
                cell.PaddingLeft = 15
                cell.BackgroundColor = veryLightGray
                comentariosTable.AddCell(cell)
            Next

            pdfDoc.Add(comentariosTable)
        End If
    End Sub

    ''' <summary>
    ''' Added as ordinary flowing content, so the footer appears right after the last section rather
    ''' than at the bottom of the page.
    ''' </summary>
    Private Sub CrearPiePaginaProfesional(pdfDoc As Document, empresaInfo As EmpresaInfo, pedidoInfo As PedidoInfo)
        pdfDoc.Add(New Paragraph(" "))

        ' Línea elegante superior
        Dim linea As New iTextSharp.text.pdf.draw.LineSeparator(0.5F, 100, primaryColor, Element.ALIGN_CENTER, 10)
        pdfDoc.Add(linea)
        Dim footerTable As New PdfPTable(1)
        footerTable.WidthPercentage = 100
        footerTable.SpacingBefore = 8

        ' Información de contacto elegante
        Dim contactInfo As New StringBuilder()
        ' Two lines are always present: the thank-you line with the trade name, and the company
        ' address. These are followed by at most one contact line.
        contactInfo.AppendLine($"Gracias por su pedido. {empresaInfo.NombreComercial}")
        contactInfo.AppendLine($"{empresaInfo.Direccion}")

        Dim contactLine As New List(Of String)
        If Not String.IsNullOrEmpty(empresaInfo.Telefono) Then
            contactLine.Add($"Tel: {empresaInfo.Telefono}")
        End If
        If Not String.IsNullOrEmpty(empresaInfo.Email) Then
            contactLine.Add($"Email: {empresaInfo.Email}")
        End If
        If Not String.IsNullOrEmpty(empresaInfo.Website) Then
            contactLine.Add($"Web: {empresaInfo.Website}")
        End If

        ' Only the contact parts that are present are joined with " | ", for example "Tel: 123 |
        ' Web: site". When all three are empty, the line is left out.
        If contactLine.Count > 0 Then
            contactInfo.AppendLine(String.Join(" | ", contactLine))
        End If

        Dim infoCell As New PdfPCell(New Phrase(contactInfo.ToString(),
            FontFactory.GetFont("Helvetica", 8, BaseColor.DarkGray)))
        infoCell.Border = Rectangle.NO_BORDER
        infoCell.HorizontalAlignment = Element.ALIGN_CENTER
        infoCell.Padding = 5
        footerTable.AddCell(infoCell)
        ' The timestamp is the local time when the PDF is generated, not the order's issue date.
        Dim copyrightCell As New PdfPCell(New Phrase(
            $"Documento generado el {DateTime.Now:dd/MM/yyyy HH:mm} • Sistema de Gestión Comercial",
            FontFactory.GetFont("Helvetica", 7, BaseColor.GRAY)))
        copyrightCell.Border = Rectangle.NO_BORDER
        copyrightCell.HorizontalAlignment = Element.ALIGN_CENTER
        copyrightCell.Padding = 2
        footerTable.AddCell(copyrightCell)

        pdfDoc.Add(footerTable)
    End Sub

    ''' <summary>
    ''' Writes each error to the debugger output and appends it to logs\pdf_errors.log under the
    ''' application folder, creating that folder if needed.
    ''' </summary>
    Private Sub RegistrarError(funcion As String, mensaje As String)
        Debug.WriteLine($"ERROR en {funcion}: {mensaje}")
        Try
            Dim logPath As String = My.Application.Info.DirectoryPath & "\logs\pdf_errors.log"
            Dim logDir As String = IO.Path.GetDirectoryName(logPath)
            If Not IO.Directory.Exists(logDir) Then
                IO.Directory.CreateDirectory(logDir)
            End If
            ' Each entry is one line made of the timestamp, the method name and the message. Any
            ' failure while logging is swallowed so it cannot escape the callers' Catch blocks.
            IO.File.AppendAllText(logPath, $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} - {funcion}: {mensaje}{vbCrLf}")
        Catch ex As Exception
        End Try
    End Sub

End Class
