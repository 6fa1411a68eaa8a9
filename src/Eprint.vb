' Drives receipt printers by building ESC/POS strings and byte commands and sending them through
' the shared prn helper to the printer named in PrinterName. A job follows one order: set
' PrinterName, open the session with StartPrint, send text with Print or PrintA and byte commands
' with SendBytesToOpenPrinter, then call EndPrint to feed, cut and close. Logos are cropped,
' scaled, thresholded to black and white and packed into a raster command. QR codes and item rows
' are built as fixed-width commands and columns. The report routines read rows through BDTools and
' Conexion to lay out cash-closing reports, sale slips, kitchen orders and stock vouchers, and
' AbrirGavetaDeCaja records each of its drawer-opening attempts in a table.
Imports RalraLio.BDTools

Module Eprint
    Private Const CM_PER_INCH As Double = 2.54F
    ''' <summary>
    ''' Each control string begins with the escape character Chr(27) and is joined in front of the
    ''' text it affects, so the mode change goes out in the same send.
    ''' </summary>
    Public Const eClear As String = Chr(27) + Chr(64)
    Public Const eCentre As String = Chr(27) + Chr(97) + Chr(49)
    Public Const eLeft As String = Chr(27) + Chr(97) + Chr(0)
    ''' <summary>
    ''' eDrawer begins with the same two characters as eClear, so it resets the printer before its
    ''' own command.
    ''' </summary>
    Public Const eDrawer As String = Chr(27) & Chr(64) & Chr(27) & Chr(112) & Chr(0) & Chr(46) & Chr(125)
    Public Const eCut As String = Chr(27) + Chr(105) + Chr(13) + Chr(10)

    Public Const eNmlText As String = Chr(27) + Chr(33) + Chr(0)
    ''' <summary>
    ''' eBigCharOff sends 5 after the mode selector, while eNmlText sends 0, so the two leave the
    ''' printer in different modes.
    ''' </summary>
    Public Const eBigCharOff As String = Chr(27) + Chr(33) + Chr(5)
    Public Const eLanguage As String = Chr(27) + Chr(116) + Chr(2)
    Private Const COL_CANT As Integer = 6
    Private Const COL_DESC As Integer = 8
    Private Const ANCHO_DESC As Integer = 40 ' caracteres muestra de desc
    ''' <summary>
    ''' Right-aligned amount column width; together with the 6-wide quantity, 2 spaces and
    ''' ANCHO_DESC it makes item rows 6 + 2 + 40 + 14 = 62 characters.
    ''' </summary>
    Private Const COL_IMPORTE As Integer = 14
    ''' <summary>
    ''' Raster widths in dots. PrintLogoEscPosRaster and RasterLogoBytes default to the 80 mm value,
    ''' and PrintLogo caps its width at the 58 mm value.
    ''' </summary>
    Public Const PUNTOS_80MM As Integer = 576
    Public Const PUNTOS_58MM As Integer = 384
    ''' <summary>
    ''' Shared flag that EImpBolESC and EImpCajESCViejo reset. EImpBolESC sets it when it finds an
    ''' advance article, and it then skips the comments line.
    ''' </summary>
    Public Anticipado As Boolean = False
    Public PrintTdoc As String = ""
    Public PrintSerie As String = ""
    Public PrintDocumento As String = ""

    ''' <summary>
    ''' Fsize is sent as the raw character after ESC !. The detail header passes 16 and the default
    ''' is 8.
    ''' </summary>
    Public Function eBigCharOn(Optional ByVal Fsize As Integer = 8) As String
        eBigCharOn = Chr(27) + Chr(33) + Chr(Fsize)
    End Function
    Public Impresora As String = "", Cuentaline As Integer = 10

    Public PrinterName As String = ""
    ''' <summary>
    ''' Every routine in the module sends through this one helper instance, so all jobs share its
    ''' open or closed session state.
    ''' </summary>
    Public prn As New RawPrinterHelper

    Public Sub StartPrint()
        ' Opens the session on whatever PrinterName holds at that moment, so PrinterName must be
        ' set first.
        prn.OpenPrint(PrinterName)
    End Sub
    Public Function moveXY(x As Byte, y As Byte) As String
        ' x and y are sent as single raw characters after ESC $, so each is limited to 0–255. The
        ' slip routine passes column values such as 130.
        Return Chr(27) & "$" & Chr(x) & Chr(y)

    End Function

    Public Function moveUp(Linea As Integer) As String
        ' Builds the ESC e sequence with Linea as a single raw character.
        Return Chr(27) & "e" & Chr(Linea)
    End Function

    Public Sub PrintA(Line As String)
        ' Sends the text with no trailing line feed, so several PrintA calls build one printed
        ' line until a Print call ends it.
        prn.SendStringToPrinter(PrinterName, Line)
    End Sub

    Public Sub PrintLogoEscPos(ByVal pngPath As String)
        ' A missing file is ignored silently and nothing is printed.
        If Not System.IO.File.Exists(pngPath) Then Exit Sub

        ' Unlike the raster routines, this prints through the Windows print system with
        ' PrintDocument, not through the raw prn session.
        Dim printDoc As New System.Drawing.Printing.PrintDocument()
        printDoc.PrinterSettings.PrinterName = PrinterName
        AddHandler printDoc.PrintPage, Sub(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
                                           Using img As System.Drawing.Image = System.Drawing.Image.FromFile(pngPath)
                                               Dim maxWidth As Integer = 280

                                               ' Width is forced to 280 and the height keeps the
                                               ' aspect ratio: a 560×200 image gets scale 0.5 and
                                               ' height 100. Images narrower than 280 are enlarged.
                                               Dim scale As Double = CDbl(maxWidth) / img.Width
                                               Dim newHeight As Integer = CInt(img.Height * scale)

                                               e.Graphics.DrawImage(img, 0, 0, maxWidth, newHeight)
                                           End Using
                                       End Sub
        ' Print raises PrintPage during this call, so the image file is opened and released within
        ' it.
        printDoc.Print()
    End Sub

    ' Convierte un Bitmap 1bpp (sólo píxeles negro/blanco) a bytes ESC/POS raster (GS v 0).
    Private Function BitmapToEscPosBytes(ByVal bmp As System.Drawing.Bitmap) As Byte()
        ' Packs a pure black/white bitmap into rows of bytes with the most significant bit first,
        ' and prefixes the GS v 0 header with the size in bytes per row and in dots.
        Dim w As Integer = bmp.Width
        Dim h As Integer = bmp.Height
        ' Rows are padded to whole bytes: width 334 gives 42 bytes per row, and the 2 spare bits
        ' at the end of each row stay 0 (white).
        Dim bytesPerLine As Integer = CInt(Math.Ceiling(w / 8.0))
        Dim raster(bytesPerLine * h - 1) As Byte

        For y As Integer = 0 To h - 1
            For b As Integer = 0 To bytesPerLine - 1
                Dim bv As Byte = 0
                For bit As Integer = 0 To 7
                    ' Bit 7 is the leftmost pixel of each byte: x = 10 falls in byte 1 at bit 2,
                    ' so its mask is 1 << 5 = 32.
                    Dim x As Integer = b * 8 + bit
                    If x < w Then
                        Dim px As System.Drawing.Color = bmp.GetPixel(x, y)
                        ' Only the red channel is tested. That is enough here because the callers
                        ' pass pixels that are either pure black or pure white.
                        If px.R = 0 Then bv = CByte(bv Or CByte(1 << (7 - bit)))
                    End If
                Next
                raster(y * bytesPerLine + b) = bv
            Next
        Next

        ' Bytes per row and height go out as little-endian pairs: a height of 300 gives yL = 44
        ' and yH = 1.
        Dim xL As Byte = CByte(bytesPerLine And 255)
        Dim xH As Byte = CByte((bytesPerLine >> 8) And 255)
        Dim yL As Byte = CByte(h And 255)
        Dim yH As Byte = CByte((h >> 8) And 255)
        ' The header is the GS v 0 command followed by the four size bytes, and the packed rows
        ' follow it with no gap.
        Dim header() As Byte = {CByte(&H1D), CByte(&H76), CByte(&H30), CByte(&H0), xL, xH, yL, yH}
        Dim result(header.Length + raster.Length - 1) As Byte
        Buffer.BlockCopy(header, 0, result, 0, header.Length)
        Buffer.BlockCopy(raster, 0, result, header.Length, raster.Length)
        Return result
    End Function

    ' Detecta si la mayoria del borde exterior es oscuro: en ese caso el logo se
    ' imprime invertido (fondo negro) para que las letras claras se lean bien.
    Private Function BordeMayormenteOscuro(ByVal img As System.Drawing.Image) As Boolean
        ' The image is drawn onto a white 32-bit canvas first, so transparent border pixels count
        ' as light instead of being read as black.
        Try
            Using bmp As New System.Drawing.Bitmap(img.Width, img.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                    g.Clear(System.Drawing.Color.White)
                    g.DrawImageUnscaled(img, 0, 0)
                End Using
                Dim total As Integer = 0
                Dim oscuros As Integer = 0
                ' Ring thickness is min(w, h) \ 8 clamped to 1..3: a 100×40 logo samples a 3-pixel
                ' ring, and a 12×12 logo samples a 1-pixel ring.
                Dim grosor As Integer = Math.Max(1, Math.Min(3, Math.Min(bmp.Width, bmp.Height) \ 8))
                For i As Integer = 0 To grosor - 1
                    For x As Integer = 0 To bmp.Width - 1
                        ' Top and bottom rows. When they coincide (height 1) the same pixel is
                        ' counted twice, and the corners are counted again in the column pass, so
                        ' the tally is weighted rather than exact.
                        Dim ys() As Integer = {i, bmp.Height - 1 - i}
                        For Each y In ys
                            If y >= 0 AndAlso y < bmp.Height Then
                                Dim c As System.Drawing.Color = bmp.GetPixel(x, y)
                                total += 1
                                ' Uses luma weights 0.3/0.59/0.11 and counts values below 128 as
                                ' dark, the same cut the raster thresholding uses.
                                If (c.R * 0.3 + c.G * 0.59 + c.B * 0.11) < 128 Then oscuros += 1
                            End If
                        Next
                    Next
                    For y As Integer = 0 To bmp.Height - 1
                        Dim xs() As Integer = {i, bmp.Width - 1 - i}
                        For Each x In xs
                            If x >= 0 AndAlso x < bmp.Width Then
                                Dim c As System.Drawing.Color = bmp.GetPixel(x, y)
                                total += 1
                                If (c.R * 0.3 + c.G * 0.59 + c.B * 0.11) < 128 Then oscuros += 1
                            End If
                        Next
                    Next
                Next
                ' Returns True only when strictly more than half of the samples are dark. Any
                ' exception returns False, which means the logo prints normally.
                Return total > 0 AndAlso (oscuros / total) > 0.5
            End Using
        Catch
            Return False
        End Try
    End Function

    ' Logo con mejor calidad en impresora termica: upscale para mas definicion,
    ' interpolacion bicubica, deteccion de borde oscuro para imprimir logos en negativo
    ' y umbral 128. Anchura por defecto = ancho del papel (576).
    Public Sub PrintLogoEscPosRaster(ByVal pngPath As String, Optional ByVal maxWidth As Integer = PUNTOS_80MM)
        Try
            ' A null, empty or missing path returns before anything, including centring, is sent.
            If String.IsNullOrEmpty(pngPath) OrElse Not System.IO.File.Exists(pngPath) Then Exit Sub
            ' centrar
            prn.SendStringToPrinter(PrinterName, eCentre)
            Using origin As System.Drawing.Image = System.Drawing.Image.FromFile(pngPath)
                If origin.Width <= 0 OrElse origin.Height <= 0 Then Exit Sub
                ' bordes oscuros => imprimir logo invertido
                Dim invertir As Boolean = BordeMayormenteOscuro(origin)
                ' Example: a 100×50 logo with maxWidth 334 gives min(334, 400) = 334, rounded down
                ' to 328 and height CInt(50 × 3.28) = 164. With the default 576, a 200-wide source
                ' gives min(576, 800) = 576.
                Dim w As Integer = Math.Min(maxWidth, origin.Width * 4) ' upscale x4 (mas definicion)
                w = (w \ 8) * 8                                              ' alinear a byte
                ' A maxWidth below 8 rounds down to 0 and ends the routine here.
                If w <= 0 Then Exit Sub
                Dim h As Integer = CInt(origin.Height * (w / origin.Width))
                If h <= 0 Then Exit Sub
                ' render suavizado a RGB con fondo blanco
                Using tmp As New System.Drawing.Bitmap(w, h)
                    Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tmp)
                        g.Clear(System.Drawing.Color.White)
                        g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                        g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
                        Using ia As New System.Drawing.Imaging.ImageAttributes()
                            ' TileFlipXY mirrors the edge pixels during bicubic sampling, so the
                            ' rim of the scaled logo is not blended with empty space outside the
                            ' source.
                            ia.SetWrapMode(System.Drawing.Drawing2D.WrapMode.TileFlipXY)
                            g.DrawImage(origin, New System.Drawing.Rectangle(0, 0, w, h), 0, 0, origin.Width, origin.Height, System.Drawing.GraphicsUnit.Pixel, ia)
                        End Using
                    End Using
                    ' umbralizar a 1bpp; si invertir, se invierte el sentido del umbral
                    Using bmp As New System.Drawing.Bitmap(w, h)
                        For yy As Integer = 0 To h - 1
                            For xx As Integer = 0 To w - 1
                                Dim c As System.Drawing.Color = tmp.GetPixel(xx, yy)
                                Dim gray As Integer = CInt(c.R * 0.3 + c.G * 0.59 + c.B * 0.11)
                                ' Inverting gray flips which pixels print: a dark border pixel
                                ' with gray 40 becomes 215 and prints white.
                                If invertir Then gray = 255 - gray
                                bmp.SetPixel(xx, yy, If(gray < 128, System.Drawing.Color.Black, System.Drawing.Color.White))
                            Next
                        Next
                        ' raster en una sola banda (GS v 0)
                        prn.SendBytesToOpenPrinter(BitmapToEscPosBytes(bmp))
                    End Using
                End Using
            End Using
            ' The line feed ends the image band and restores left alignment for the text that
            ' follows.
            prn.SendStringToPrinter(PrinterName, Chr(10) & eLeft)
        Catch ex As Exception
            ' Errors are logged with the path and swallowed, and the print session is left open
            ' for the caller.
            EventLogHelper.LogError("Eprint.PrintLogoEscPosRaster", ex, pngPath)
        End Try
    End Sub

    ' Igual que PrintLogoEscPosRaster, pero devuelve los bytes en lugar de enviarlos.
    Public Function RasterLogoBytes(ByVal pngPath As String, Optional ByVal maxWidth As Integer = PUNTOS_80MM) As Byte()
        ' Uses the same sizing, inversion and thresholding as PrintLogoEscPosRaster but adds no
        ' centring or trailing line feed. It returns Nothing for a missing file, zero size or any
        ' error, so callers must check the result.
        Try
            If String.IsNullOrEmpty(pngPath) OrElse Not System.IO.File.Exists(pngPath) Then Return Nothing
            Using origin As System.Drawing.Image = System.Drawing.Image.FromFile(pngPath)
                If origin.Width <= 0 OrElse origin.Height <= 0 Then Return Nothing
                Dim invertir As Boolean = BordeMayormenteOscuro(origin)
                Dim w As Integer = Math.Min(maxWidth, origin.Width * 4)
                w = (w \ 8) * 8
                If w <= 0 Then Return Nothing
                Dim h As Integer = CInt(origin.Height * (w / origin.Width))
                If h <= 0 Then Return Nothing
                Using tmp As New System.Drawing.Bitmap(w, h)
                    Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tmp)
                        g.Clear(System.Drawing.Color.White)
                        g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                        g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
                        Using ia As New System.Drawing.Imaging.ImageAttributes()
                            ia.SetWrapMode(System.Drawing.Drawing2D.WrapMode.TileFlipXY)
                            g.DrawImage(origin, New System.Drawing.Rectangle(0, 0, w, h), 0, 0, origin.Width, origin.Height, System.Drawing.GraphicsUnit.Pixel, ia)
                        End Using
                    End Using
                    Using bmp As New System.Drawing.Bitmap(w, h)
                        For yy As Integer = 0 To h - 1
                            For xx As Integer = 0 To w - 1
                                Dim c As System.Drawing.Color = tmp.GetPixel(xx, yy)
                                Dim gray As Integer = CInt(c.R * 0.3 + c.G * 0.59 + c.B * 0.11)
                                If invertir Then gray = 255 - gray
                                bmp.SetPixel(xx, yy, If(gray < 128, System.Drawing.Color.Black, System.Drawing.Color.White))
                            Next
                        Next
                        ' Returning inside the Using blocks still disposes both bitmaps and the
                        ' source image.
                        Return BitmapToEscPosBytes(bmp)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Eprint.RasterLogoBytes", ex, pngPath)
            Return Nothing
        End Try
    End Function

    ' Comandos ESC/POS (GS ( k) para imprimir un codigo QR.
    Public Function QrBytes(ByVal data As String, Optional ByVal moduleSize As Byte = 6, Optional ByVal errorCorrection As Byte = 49) As Byte()
        ' Null or empty data returns Nothing instead of an empty command.
        If String.IsNullOrEmpty(data) Then
            Return Nothing
        Else
            Dim cmd As New List(Of Byte)
            ' Three setting blocks come first. moduleSize and errorCorrection are written
            ' unchecked as the last byte of the second and third blocks.
            cmd.AddRange(New Byte() {29, 40, 107, 4, 0, 49, 65, 50, 0})
            cmd.AddRange(New Byte() {29, 40, 107, 3, 0, 49, 67, moduleSize})
            cmd.AddRange(New Byte() {29, 40, 107, 3, 0, 49, 69, errorCorrection})
            ' The data is UTF-8 encoded, so an accented character takes two bytes and counts twice
            ' toward the length.
            Dim datos() As Byte = System.Text.Encoding.UTF8.GetBytes(data)
            ' The store block's length counts the data plus 3 fixed bytes, written little-endian:
            ' 20 data bytes give 23, 0 and 300 give 303 → 47, 1. The two-byte field tops out at
            ' 65535.
            Dim largo As Integer = datos.Length + 3
            cmd.AddRange(New Byte() {29, 40, 107, CByte(largo And 255), CByte((largo >> 8) And 255), 49, 80, 48})
            cmd.AddRange(datos)
            ' The closing block must follow the data block, so the list order here matters.
            cmd.AddRange(New Byte() {29, 40, 107, 3, 0, 49, 81, 48})
            Return cmd.ToArray()
        End If
    End Function

    ' Recorta los margenes en blanco del logo y lo guarda en la carpeta temporal.
    Public Function RutaLogoRecortada(ByVal pngPath As String) As String
        Try
            ' Returns the input path unchanged in each case where no crop is written: a null,
            ' empty or missing file, no ink pixel, a crop that is nearly full size, or an error.
            ' The result can therefore be used directly as a path.
            If String.IsNullOrEmpty(pngPath) OrElse Not System.IO.File.Exists(pngPath) Then Return pngPath
            Using src As New System.Drawing.Bitmap(pngPath)
                ' The bounds start inverted (minimums at the image size, maximums at -1) so the
                ' first ink pixel sets them. If no ink is found, each maximum stays below its
                ' minimum.
                Dim minX As Integer = src.Width
                Dim minY As Integer = src.Height
                Dim maxX As Integer = -1
                Dim maxY As Integer = -1
                For y As Integer = 0 To src.Height - 1
                    For x As Integer = 0 To src.Width - 1
                        Dim c As System.Drawing.Color = src.GetPixel(x, y)
                        ' Ink means alpha above 20 and luma below 240, so both transparent pixels
                        ' and near-white backgrounds count as margin.
                        Dim tinta As Boolean = c.A > 20 AndAlso (c.R * 0.3 + c.G * 0.59 + c.B * 0.11) < 240
                        If tinta Then
                            If x < minX Then minX = x
                            If x > maxX Then maxX = x
                            If y < minY Then minY = y
                            If y > maxY Then maxY = y
                        End If
                    Next
                Next
                If maxX < minX OrElse maxY < minY Then Return pngPath
                ' The margin is 2% of the width and at least 2 px: a 500-wide logo keeps 10 px
                ' around the ink, clamped to the image edges.
                Dim margen As Integer = Math.Max(2, CInt(src.Width * 0.02))
                minX = Math.Max(0, minX - margen)
                minY = Math.Max(0, minY - margen)
                maxX = Math.Min(src.Width - 1, maxX + margen)
                maxY = Math.Min(src.Height - 1, maxY + margen)
                Dim ancho As Integer = maxX - minX + 1
                Dim alto As Integer = maxY - minY + 1
                ' No file is written when the crop would trim 2 px or less on both axes.
                If ancho >= src.Width - 2 AndAlso alto >= src.Height - 2 Then Return pngPath
                ' The temp file name depends only on the source file name, so each call overwrites
                ' the previous crop, and same-named sources in different folders share one file.
                Dim destino As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "nanologo_" & System.IO.Path.GetFileNameWithoutExtension(pngPath) & "_crop.png")
                Using recorte As New System.Drawing.Bitmap(ancho, alto)
                    Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(recorte)
                        ' Copies the chosen source rectangle at 1:1 into a bitmap the size of the
                        ' crop.
                        g.DrawImage(src, New System.Drawing.Rectangle(0, 0, ancho, alto), minX, minY, ancho, alto, System.Drawing.GraphicsUnit.Pixel)
                    End Using
                    recorte.Save(destino, System.Drawing.Imaging.ImageFormat.Png)
                End Using
                Return destino
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Eprint.RutaLogoRecortada", ex, pngPath)
            Return pngPath
        End Try
    End Function

    Public Function ExtraerPrimeraUrl(ByVal texto As String) As String
        ' Blank input returns an empty string, as does a failed match or any regex error.
        If String.IsNullOrWhiteSpace(texto) Then Return ""
        Try
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(texto, "(https?://[^\s]+)|(www\.[^\s]+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Return ""
            ' Trailing punctuation is trimmed repeatedly, so a match ending in ")." loses both
            ' characters.
            Dim url As String = m.Value.TrimEnd("."c, ","c, ";"c, ")"c, "]"c, ">"c)
            If url.StartsWith("www.", StringComparison.OrdinalIgnoreCase) Then url = "https://" & url
            Return url
        Catch
            Return ""
        End Try
    End Function

    Public Sub PrintQrEscPos(ByVal data As String, Optional ByVal moduleSize As Byte = 6, Optional ByVal errorCorrection As Byte = 49)
        ' Builds the same command sequence as QrBytes, but centres first, sends it on the open
        ' session and then restores left alignment. Empty data prints nothing.
        If String.IsNullOrEmpty(data) Then Exit Sub
        prn.SendStringToPrinter(PrinterName, eCentre)
        Dim cmd As New List(Of Byte)
        cmd.AddRange(New Byte() {29, 40, 107, 4, 0, 49, 65, 50, 0})
        cmd.AddRange(New Byte() {29, 40, 107, 3, 0, 49, 67, moduleSize})
        cmd.AddRange(New Byte() {29, 40, 107, 3, 0, 49, 69, errorCorrection})
        Dim datos() As Byte = System.Text.Encoding.UTF8.GetBytes(data)
        Dim largo As Integer = datos.Length + 3
        Dim pL As Byte = CByte(largo And 255)
        Dim pH As Byte = CByte((largo >> 8) And 255)
        cmd.AddRange(New Byte() {29, 40, 107, pL, pH, 49, 80, 48})
        cmd.AddRange(datos)
        cmd.AddRange(New Byte() {29, 40, 107, 3, 0, 49, 81, 48})
        ' Requires the session opened by StartPrint.
        prn.SendBytesToOpenPrinter(cmd.ToArray())
        prn.SendStringToPrinter(PrinterName, Chr(10) & eLeft)
    End Sub

    Public Sub PrintHeaderDetalle()
        ' The header row is 6 + 2 + 40 + 14 = 62 characters, matching the item rows from
        ' PrintItemEscPos.
        prn.SendStringToPrinter(PrinterName, eLeft & eNmlText)
        Dim hCant As String = "CANT."
        Dim hDesc As String = "DESCRIPCION"
        Dim hImporte As String = "IMPORTE"
        Dim linea As String = hCant.PadLeft(6) & New String(" "c, 2) & hDesc.PadRight(ANCHO_DESC).Substring(0, ANCHO_DESC) & hImporte.PadLeft(COL_IMPORTE)
        prn.SendStringToPrinter(PrinterName, eCentre & eBigCharOn(16) & linea & eBigCharOff & vbLf)
        ' ESC @ initialises the printer after the header, clearing the size and alignment modes
        ' set for it.
        prn.SendStringToPrinter(PrinterName, eClear)
    End Sub

    Public Sub PrintItemEscPos(ByVal cantidad As Decimal, ByVal descripcion As String, ByVal observaciones As String, ByVal importe As Decimal, ByVal descuento As Decimal, ByVal porc_dscto As Decimal)
        prn.SendStringToPrinter(PrinterName, eLeft)
        ' Numbers use ##,##0.00 with the current culture's separators, so 1234.5 prints as
        ' 1,234.50 in a culture that groups with commas.
        Dim sCant As String = cantidad.ToString("##,##0.00")
        Dim sImporte As String = importe.ToString("##,##0.00")
        Dim sDscto As String = descuento.ToString("##,##0.00")
        ' The percentage drops trailing zeros: 10.50 prints as "10.5" and 15 as "15".
        Dim sPorc As String = porc_dscto.ToString("0.##")
        ' Null texts become empty, and CRLF is normalised to LF so that one split on LF separates
        ' the lines.
        descripcion = If(descripcion, "").Replace(vbCrLf, vbLf)
        observaciones = If(observaciones, "").Replace(vbCrLf, vbLf)
        Dim lineas() As String = descripcion.Split(New Char() {ControlChars.Lf})
        Dim primera As String = lineas(0)
        ' Only the first description line shares the row with quantity and amount. It is padded or
        ' cut to exactly 40 characters, and anything past that on this line is not printed.
        prn.SendStringToPrinter(PrinterName, eLeft & sCant.PadLeft(6) & New String(" "c, 2) & primera.PadRight(ANCHO_DESC).Substring(0, ANCHO_DESC) & sImporte.PadLeft(COL_IMPORTE) & vbLf)
        ' The remaining description lines are wrapped by PrintLineaDetalle under the description
        ' column.
        For i As Integer = 1 To lineas.Length - 1
            PrintLineaDetalle(lineas(i))
        Next
        ' The discount row prints only for a positive discount. It is indented 8 spaces to line up
        ' with the description, and its amount is shown with a leading minus in the amount column.
        If descuento > 0 Then
            Dim etiqueta As String = String.Format("Descuento ({0}%)", sPorc)
            If etiqueta.Length > ANCHO_DESC Then etiqueta = etiqueta.Substring(0, ANCHO_DESC)
            prn.SendStringToPrinter(PrinterName, eLeft & New String(" "c, 8) & etiqueta.PadRight(ANCHO_DESC) & ("-" & sDscto).PadLeft(COL_IMPORTE) & vbLf)
        End If
        ' Observations print only when they contain non-space text, and each line is wrapped with
        ' a --> marker.
        If observaciones.Trim().Length > 0 Then
            For Each obs As String In observaciones.Split(New Char() {ControlChars.Lf})
                PrintLineaObs(obs)
            Next
        End If
    End Sub

    Private Sub PrintLineaDetalle(ByVal texto As String)
        ' Trimmed text is printed in chunks of 40 characters, each indented 8 spaces: 90
        ' characters become rows of 40, 40 and 10. A blank line prints nothing.
        Dim resto As String = texto.Trim()
        If resto.Length = 0 Then Exit Sub
        Do While resto.Length > 0
            Dim trozo As String = resto.Substring(0, Math.Min(ANCHO_DESC, resto.Length))
            prn.SendStringToPrinter(PrinterName, eLeft & New String(" "c, 8) & trozo & vbLf)
            resto = resto.Substring(Math.Min(ANCHO_DESC, resto.Length))
        Loop
    End Sub

    Private Sub PrintLineaObs(ByVal texto As String)
        ' Uses the same chunking as PrintLineaDetalle with a --> marker after the indent, so each
        ' row is at most 8 + 4 + 40 = 52 characters.
        Dim resto As String = texto.Trim()
        If resto.Length = 0 Then Exit Sub
        Do While resto.Length > 0
            Dim trozo As String = resto.Substring(0, Math.Min(ANCHO_DESC, resto.Length))
            prn.SendStringToPrinter(PrinterName, eLeft & New String(" "c, 8) & "--> " & trozo & vbLf)
            resto = resto.Substring(Math.Min(ANCHO_DESC, resto.Length))
        Loop
    End Sub

    Public Sub Print(Line As String)
        ' Always ends the line with LF, while PrintA is used for partial lines.
        prn.SendStringToPrinter(PrinterName, Line & vbLf)
    End Sub

    Public Sub PrintDashes()
        ' Prints a rule of 78 dashes in normal text, left aligned. The slip routine uses it.
        Print(eLeft & eNmlText & "-".PadRight(78, "-"c))
    End Sub

    Public Function Numbersp(Numero As String) As String
        ' Parses the text with the current culture, formats it with two decimals and right-aligns
        ' it to 20: "1234.5" becomes 12 spaces plus "1,234.50". Non-numeric text makes CDbl throw.
        Return Format(CDbl(Numero), "##,##0.00").Trim().PadLeft(20, " "c)
    End Function

    Public Sub OpenGaveta()
        ' Five line feeds come before the cut, then eDrawer; Print adds one more LF after it.
        Print(vbLf & vbLf & vbLf & vbLf & vbLf & eCut & eDrawer)
    End Sub

    Public Sub EndPrint(Optional ByVal cortar As Boolean = True)
        ' With cortar, two line feeds and then the feed-and-cut sequence are sent. The session is
        ' closed either way.
        If cortar Then PrintA(vbLf & vbLf & Chr(27) & "d" & Chr(2) & Chr(27) & "i")
        prn.ClosePrint()
    End Sub

    Public Sub AbrirGavetaDeCaja(Optional ByVal serie As Integer = 0, Optional ByVal motivo As String = "MANUAL", Optional ByVal documento As String = "")
        Dim impresoraCaja As String = ""
        Try
            ' A serie of 0 or less adds no series filter, so any printer of this terminal
            ' qualifies.
            Dim filtroSerie As String = If(serie > 0, String.Format(" AND Serie={0}", serie), "")
            ' Picks one printer for this computer name with a non-empty Impresora, preferring the
            ' higher Driver and then TD. Lookup errors are swallowed and leave the name empty.
            impresoraCaja = Conexion.BuscarDato("SELECT Impresora FROM tbl_imprinters" & String.Format(" WHERE Terminal='{0}'{1}", My.Computer.Name, filtroSerie) & "   AND IFNULL(Impresora,'') <> '' ORDER BY Driver DESC, TD LIMIT 1", 0)
        Catch
        End Try
        ' Each outcome (no printer, success, or failure with the exception text) is written to
        ' tbl_gaveta_log through RegistrarApertura.
        If String.IsNullOrWhiteSpace(impresoraCaja) Then
            RegistrarApertura(serie, motivo, "IMPRESORA", "", documento, False, "sin impresora configurada para esta terminal")
            EventLogHelper.LogInfo("AbrirGavetaDeCaja", String.Format("sin impresora en tbl_imprinters para {0} serie={1}", My.Computer.Name, serie))
        Else
            Try
                ' AbrirCajonImpresora also stores this printer in PrinterName, where it stays for
                ' later jobs.
                AbrirCajonImpresora(impresoraCaja)
                RegistrarApertura(serie, motivo, "IMPRESORA", impresoraCaja, documento, True, "")
            Catch ex As Exception
                RegistrarApertura(serie, motivo, "IMPRESORA", impresoraCaja, documento, False, ex.Message)
                EventLogHelper.LogError("AbrirGavetaDeCaja", ex, "impresora " & impresoraCaja)
            End Try
        End If
    End Sub

    Private Sub RegistrarApertura(ByVal serie As Integer, ByVal motivo As String, ByVal medio As String, ByVal dispositivo As String, ByVal documento As String, ByVal exito As Boolean, ByVal detalle As String)
        Try
            ' A placeholder user is used when no one is logged in.
            Dim usuario As String = If(String.IsNullOrWhiteSpace(BDTools._usuarioLogueado), "(sin sesión)", BDTools._usuarioLogueado)
            ' Values are quoted with Esc. A serie of 0 or less, a blank documento and a blank
            ' detalle become SQL NULL, detalle is cut to 250 characters, and Exito is stored as 1
            ' or 0.
            BDTools.UpdateRegistrosS("INSERT INTO tbl_gaveta_log (Usuario, Terminal, Serie, Motivo, Medio,                            Dispositivo, Documento, Exito, Detalle) VALUES (" &
                                     Esc(usuario) & ", " & Esc(My.Computer.Name) & ", " &
                                     If(serie > 0, serie.ToString(), "NULL") & ", " &
                                     Esc(motivo) & ", " & Esc(medio) & ", " & Esc(dispositivo) & ", " &
                                     If(String.IsNullOrWhiteSpace(documento), "NULL", Esc(documento)) & ", " &
                                     If(exito, "1", "0") & ", " &
                                     If(String.IsNullOrWhiteSpace(detalle), "NULL", Esc(Left(detalle, 250))) & ")")
        Catch ex As Exception
            ' A logging failure is only noted in the event log and does not interrupt the drawer
            ' opening.
            EventLogHelper.LogInfo("RegistrarApertura", "no se pudo anotar: " & ex.Message)
        End Try
    End Sub

    Private Function Esc(ByVal s As String) As String
        ' Wraps the text in single quotes, doubling quotes and backslashes: a'b\c becomes
        ' 'a''b\\c'. Nothing becomes ''.
        Return "'" & If(s, "").Replace("\", "\\").Replace("'", "''") & "'"
    End Function

    Public Sub AbrirCajonImpresora(Optional ByVal impresora As String = "")
        Try
            ' A non-empty argument replaces the shared PrinterName for later jobs as well. An
            ' empty argument reuses the current value, and if that is also empty nothing is sent.
            If impresora.Length > 0 Then PrinterName = impresora
            If PrinterName.Length = 0 Then Exit Sub
            StartPrint()
            Try
                ' The drawer command goes out in its own short session, and Finally closes that
                ' session even if the send fails.
                PrintA(Chr(27) & "p" & Chr(0) & Chr(25) & Chr(250))
            Finally
                prn.ClosePrint()
            End Try
        Catch ex As Exception
            ' Errors are logged with the printer name and not rethrown.
            EventLogHelper.LogError("Eprint.AbrirCajon", ex, PrinterName)
        End Try
    End Sub

    Public Sub PrintLogo(Optional ByVal logoPath As String = "D:\logo.png")
        Try
            ' A missing logo is only reported on the console, and no exception reaches the caller.
            If Not System.IO.File.Exists(logoPath) Then
                Console.WriteLine("Logo no encontrado: " & logoPath)
                Exit Sub
            End If
            Using original As System.Drawing.Image = System.Drawing.Image.FromFile(logoPath)
                ' Width is capped at 384 dots but not rounded to a multiple of 8, because the row
                ' packing pads instead: a 500×200 logo becomes 384×154. Narrower logos keep their
                ' size.
                Dim anchoMax As Integer = PUNTOS_58MM
                Dim ancho As Integer = Math.Min(original.Width, anchoMax)
                Dim alto As Integer = CInt(original.Height * (ancho / original.Width))
                Using escalado As New System.Drawing.Bitmap(ancho, alto)
                    Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(escalado)
                        g.DrawImage(original, 0, 0, ancho, alto)
                    End Using
                    ' Thresholds at 128 and returns a new bitmap, which is disposed right after
                    ' packing.
                    Dim bn As System.Drawing.Bitmap = ConvertToBlackWhite(escalado, 128)
                    Dim datos() As Byte = ConvertBitmapToPrinterFormat(bn)
                    bn.Dispose()
                    ' The header sizes mirror BitmapToEscPosBytes: bytes per row and height in
                    ' dots as little-endian pairs.
                    Dim bytesPorLinea As Integer = CInt(Math.Ceiling(ancho / 8.0))
                    Dim xL As Byte = CByte(bytesPorLinea And 255)
                    Dim xH As Byte = CByte((bytesPorLinea >> 8) And 255)
                    Dim yL As Byte = CByte(alto And 255)
                    Dim yH As Byte = CByte((alto >> 8) And 255)
                    Dim header() As Byte = {29, 118, 48, 0, xL, xH, yL, yH}
                    Dim comando(header.Length + datos.Length - 1) As Byte
                    Array.Copy(header, 0, comando, 0, header.Length)
                    Array.Copy(datos, 0, comando, header.Length, datos.Length)
                    ' Sent with SendBytesToLocalPrinter by printer name, not with the open-session
                    ' send the raster routines use.
                    prn.SendBytesToLocalPrinter(PrinterName, comando)
                    Print("")
                    Print("")
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine("Error imprimiendo logo: " & ex.Message)
        End Try
    End Sub

    Private Function ConvertToBlackWhite(ByVal original As System.Drawing.Bitmap, ByVal threshold As Integer) As System.Drawing.Bitmap
        Dim bn As New System.Drawing.Bitmap(original.Width, original.Height)
        For y As Integer = 0 To original.Height - 1
            For x As Integer = 0 To original.Width - 1
                Dim c As System.Drawing.Color = original.GetPixel(x, y)
                ' A gray value equal to the threshold stays black: 128 prints black and 129 prints
                ' white. The caller owns the returned bitmap.
                Dim gray As Integer = CInt(c.R * 0.3 + c.G * 0.59 + c.B * 0.11)
                If gray > threshold Then
                    bn.SetPixel(x, y, System.Drawing.Color.White)
                Else
                    bn.SetPixel(x, y, System.Drawing.Color.Black)
                End If
            Next
        Next
        Return bn
    End Function

    Private Function ConvertBitmapToPrinterFormat(ByVal bmp As System.Drawing.Bitmap) As Byte()
        Dim w As Integer = bmp.Width
        Dim h As Integer = bmp.Height
        ' Uses the same MSB-first packing as BitmapToEscPosBytes but with no header, and treats a
        ' pixel as dark when GetBrightness is below 0.5 instead of testing red.
        Dim bytesPerLine As Integer = CInt(Math.Ceiling(w / 8.0))
        Dim total As Integer = bytesPerLine * h
        Dim datos(total - 1) As Byte
        For y As Integer = 0 To h - 1
            For b As Integer = 0 To bytesPerLine - 1
                Dim bv As Byte = 0
                For bit As Integer = 0 To 7
                    Dim x As Integer = b * 8 + bit
                    If x < w Then
                        If bmp.GetPixel(x, y).GetBrightness() < 0.5 Then bv = CByte(bv Or CByte(1 << (7 - bit)))
                    End If
                Next
                datos(y * bytesPerLine + b) = bv
            Next
        Next
        Return datos
    End Function

    Public Sub EImpCajESC(ByVal id As Integer, ByVal Impresora As String)
        Try
            ' On any exception from the report, the session close is attempted with its own
            ' failure ignored, and then the message is shown to the user.
            EImpCajESCNuevo(id, Impresora)
        Catch ex As Exception
            Try
                prn.ClosePrint()
            Catch
            End Try
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Prirorio Negocios")
        End Try
    End Sub

    Private Sub EImpCajESCNuevo(ByVal id As Integer, ByVal Impresora As String)
        ' Sets the shared printer, opens the session, and sends a double reset plus setup
        ' sequences before any content.
        PrinterName = Impresora
        StartPrint()
        PrintA(eClear)
        PrintA(eClear)
        PrintA(Chr(27) & "0")
        PrintA(Chr(27) & "x" & Chr(0))
        PrintA(eBigCharOff)

        ' Uses the configured company logo, otherwise Logos\logog.png beside the executable. The
        ' logo is cropped first and rasterised at 334, which rounds down to 328 dots.
        Dim logo As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logog.png", Declaraciones.LogoEmpresaPath)
        If System.IO.File.Exists(logo) Then
            PrintLogoEscPosRaster(RutaLogoRecortada(logo), 334)
            Print("")
        End If

        ' The company block prints only when TBL_EMPRESA has exactly one row. Its columns are read
        ' by position, so the table's column order matters.
        Dim dsEmp As DataSet = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")
        If dsEmp.Tables(0).Rows.Count = 1 Then
            Dim emp As DataRow = dsEmp.Tables(0).Rows(0)
            Print(eCentre & emp(1).ToString().ToUpper())
            Print(eCentre & "RUC: " & emp(0).ToString())
            Print(eCentre & emp(4).ToString())
            Print(eCentre & emp(2).ToString())
            Print(eCentre & emp(3).ToString())
            Print(eCentre & emp(6).ToString())
        End If
        dsEmp.Dispose()
        PrintA(eLeft)
        ' The report is laid out for 62 columns, and every separator and row helper below receives
        ' 62.
        Print(LineaDoble(62))

        Dim dsCaja As DataSet = BDTools.CargaDS("SELECT h.serie, h.Fecha, h.Horaa, IFNULL(h.FechaHorac,NOW()) FechaHorac, h.Usuario,   (SELECT descripcion FROM tbl_terminales WHERE id=h.serie AND tipdoc='03') sucursal " & String.Format("FROM tbl_cajah h WHERE h.id={0}", id))
        ' An unknown box id prints a notice, then cuts and closes the job.
        If dsCaja.Tables(0).Rows.Count = 0 Then
            Print(eCentre & "Caja no encontrada")
            EndPrint(True)
            dsCaja.Dispose()
            Exit Sub
        End If

        Dim cab As DataRow = dsCaja.Tables(0).Rows(0)
        ' The series is padded to three digits: 7 becomes "007".
        Dim serie As String = cab("serie").ToString().PadLeft(3, "0"c)
        ' The opening time joins separate date and time columns. The query replaces a missing
        ' closing time with NOW(), so a box that is still open shows the query time.
        Dim apertura As String = Format(CDate(cab("Fecha").ToString()), "dd/MM/yyyy") & " " & Format(CDate(cab("Horaa").ToString()), "HH:mm")
        Dim cierre As String = Format(CDate(cab("FechaHorac").ToString()), "dd/MM/yyyy HH:mm")
        Dim sucursal As String = cab("sucursal").ToString()
        Dim cajero As String = cab("Usuario").ToString()
        dsCaja.Dispose()

        PrintBoldLine(eCentre & String.Format("CIERRE DE CAJA  N° {0}", id))
        PrintBoldLine(eCentre & String.Format("SERIE {0}", serie))
        PrintA(eLeft)
        Print(LineaSimple(62))
        Print(FilaLabel("SUCURSAL", sucursal, 62))
        Print(FilaLabel("CAJERO", cajero, 62))
        Print(FilaLabel("APERTURA", apertura, 62))
        Print(FilaLabel("CIERRE", cierre, 62))
        Print(LineaSimple(62))

        ' Resumen del dia
        Dim ventaNeta As Decimal = ScalarDec(String.Format("SELECT IFNULL(SUM(venta),0) FROM tbl_ventah WHERE id_caja={0} AND estado<>99", id))
        ' Sales and ticket count share one filter: this box's sales with estado other than 99.
        Dim tickets As Integer = ScalarInt(String.Format("SELECT COUNT(*) FROM tbl_ventah WHERE id_caja={0} AND estado<>99", id))
        ' The average ticket is guarded against zero tickets: 1500 over 12 tickets gives 125.
        Dim promedio As Decimal = If(tickets > 0, ventaNeta / tickets, 0D)
        ' Net box movements: rows with id_tipmov 0 add and all other rows subtract.
        Dim auditable As Decimal = ScalarDec(String.Format("SELECT IFNULL(SUM(CASE WHEN id_tipmov=0 THEN Monto ELSE -Monto END),0) FROM tbl_cajad WHERE id={0}", id))

        ' Orders are selected by the box's opening date, not by box id. The shift filter also
        ' matches the cashier's user name, while the day filter covers every user.
        Dim fechaSql As String = Format(CDate(cab("Fecha").ToString()), "yyyy-MM-dd")
        ' Quotes in the cashier name are doubled before it goes into the SQL literal.
        Dim cajeroSql As String = cajero.Replace("'", "''")
        Dim filtroTurno As String = String.Format("DATE(p.fechahora)='{0}' AND p.estado<>99 AND p.id_usuario='{1}'", fechaSql, cajeroSql)
        Dim filtroDia As String = String.Format("DATE(p.fechahora)='{0}' AND p.estado<>99", fechaSql)
        Dim pedTurnoCant As Integer = ScalarInt(String.Format("SELECT COUNT(*) FROM tbl_pedidoh p WHERE {0}", filtroTurno))
        Dim pedTurnoTotal As Decimal = ScalarDec(String.Format("SELECT IFNULL(SUM(p.total),0) FROM tbl_pedidoh p WHERE {0}", filtroTurno))
        ' Advances are joined to orders by terminal and order number, then filtered like the
        ' orders.
        Dim pedTurnoAnticipos As Decimal = ScalarDec("SELECT IFNULL(SUM(a.Monto),0) FROM tbl_pagoacuenta a  INNER JOIN tbl_pedidoh p ON p.id_terminal=a.id_terminal AND p.id_venta=a.Pedido " & String.Format(" WHERE {0}", filtroTurno))
        Dim pedDiaCant As Integer = ScalarInt(String.Format("SELECT COUNT(*) FROM tbl_pedidoh p WHERE {0}", filtroDia))
        Dim pedDiaTotal As Decimal = ScalarDec(String.Format("SELECT IFNULL(SUM(p.total),0) FROM tbl_pedidoh p WHERE {0}", filtroDia))
        Dim pedDiaAnticipos As Decimal = ScalarDec("SELECT IFNULL(SUM(a.Monto),0) FROM tbl_pagoacuenta a  INNER JOIN tbl_pedidoh p ON p.id_terminal=a.id_terminal AND p.id_venta=a.Pedido " & String.Format(" WHERE {0}", filtroDia))

        PrintBoldLine(eCentre & ">> RESUMEN DEL DIA <<")
        PrintA(eLeft)
        Print(FilaMonto("Venta neta", ventaNeta, 62))
        Print(FilaMonto("Tickets emitidos", tickets, 62))
        Print(FilaMonto("Ticket promedio", promedio, 62))
        Print(FilaMonto("Monto auditable (caja)", auditable, 62))
        Print(LineaSimple(62))
        PrintBoldLine(FilaMonto(String.Format("Pedidos del turno ({0})", pedTurnoCant), pedTurnoTotal, 62))
        ' The advance and balance lines appear only when advances exist. The balance is total
        ' minus advances, for example 500 - 150 = 350.
        If pedTurnoAnticipos > 0 Then
            Print(FilaMonto("  - Anticipos", -pedTurnoAnticipos, 62))
            PrintBoldLine(FilaMonto("  = Saldo por cobrar", pedTurnoTotal - pedTurnoAnticipos, 62))
        End If
        PrintBoldLine(FilaMonto(String.Format("Pedidos del dia ({0})", pedDiaCant), pedDiaTotal, 62))
        If pedDiaAnticipos > 0 Then
            Print(FilaMonto("  - Anticipos", -pedDiaAnticipos, 62))
            PrintBoldLine(FilaMonto("  = Saldo por cobrar", pedDiaTotal - pedDiaAnticipos, 62))
        End If
        Print(LineaSimple(62))

        ' Medios de pago
        Dim dsMedios As DataSet = BDTools.CargaDS("SELECT IFNULL(mt.descripcion,'OTRO') metodo,        SUM(CASE WHEN d.id_tipmov=0 THEN d.Monto ELSE -d.Monto END) monto   FROM tbl_cajad d   LEFT JOIN tbl_metodos mt ON mt.id=d.id_medio " & String.Format(" WHERE d.id={0} AND IFNULL(mt.grupo,0)=0 ", id) & " GROUP BY mt.descripcion HAVING monto<>0 ORDER BY 2 DESC")
        PrintBoldLine(eCentre & "MEDIOS DE PAGO UTILIZADOS")
        PrintA(eLeft)
        If dsMedios.Tables(0).Rows.Count = 0 Then
            Print(eCentre & "(sin movimientos)")
        Else
            For Each fila As DataRow In dsMedios.Tables(0).Rows
                Print(FilaMonto(fila("metodo").ToString(), Convert.ToDecimal(fila("monto")), 62))
            Next
        End If
        dsMedios.Dispose()
        Print(LineaSimple(62))

        ' Arqueo de efectivo
        Dim aperturaCaja As Decimal = ScalarDec(String.Format("SELECT IFNULL(SUM(Monto),0) FROM tbl_cajad WHERE id={0} AND Tipo='AP'", id))
        ' The opening fund comes from rows tagged Tipo 'AP'. Cash income counts inflows with
        ' id_medio 1 and excludes that opening row.
        Dim cobrosEfectivo As Decimal = ScalarDec("SELECT IFNULL(SUM(CASE WHEN id_tipmov=0 THEN Monto ELSE 0 END),0) " & String.Format("  FROM tbl_cajad WHERE id={0} AND id_medio=1 AND Tipo<>'AP'", id))
        ' Expenses sum -Monto over rows with id_tipmov 1, leaving out id_medio 56.
        Dim gastosEfectivo As Decimal = ScalarDec(String.Format("SELECT IFNULL(SUM(-Monto),0) FROM tbl_cajad WHERE id={0} AND id_tipmov=1 AND id_medio<>56", id))
        Dim cajaChica As Decimal = ScalarDec(String.Format("SELECT IFNULL(SUM(monto),0) FROM tbl_cajachica_asignaciones WHERE id_cajah={0}", id))
        ' Example: opening 200 + cash income 850 - expenses 50 = 1000 in the drawer. With 300
        ' moved to petty cash, 700 remains as the fund.
        Dim efectivo As Decimal = aperturaCaja + cobrosEfectivo - gastosEfectivo
        PrintBoldLine(eCentre & "ARQUEO DE EFECTIVO")
        PrintA(eLeft)
        Print(FilaMonto("Apertura caja", aperturaCaja, 62))
        Print(FilaMonto("+ Cobros efectivo", cobrosEfectivo, 62))
        ' Expenses and petty cash are printed negated, so their column reads as a subtraction.
        Print(FilaMonto("- Gastos efectivo", -gastosEfectivo, 62))
        Print(LineaSimple(62))
        ' Emphasis is switched on only around the cash total line.
        PrintA(Chr(27) & "E" & Chr(1))
        Print(FilaMonto("EFECTIVO EN CAJA", efectivo, 62))
        PrintA(Chr(27) & "E" & Chr(0))
        Print(FilaMonto("Transferido a caja chica", -cajaChica, 62))
        Print(FilaMonto("Queda en caja (fondo)", efectivo - cajaChica, 62))
        Print(LineaSimple(62))

        ' Alertas
        Dim alertas As New List(Of String)
        ' The alert checks run in their own Try, so a failure stops further alerts while the
        ' report continues with the alerts already collected.
        Try
            ' Counts this box's electronic document types 01, 03, 07 and 08, excluding estado 99.
            Dim ticketsElectronicos As Integer = ScalarInt(String.Format("SELECT COUNT(*) FROM tbl_ventah WHERE id_caja={0} AND estado<>99 AND tipdoc IN ('01','03','07','08')", id))
            Dim aceptados As Integer = 0
            Dim desde As String = Format(CDate(cab("Fecha").ToString()), "yyyy-MM-dd") & " " & Format(CDate(cab("Horaa").ToString()), "HH:mm:ss")
            Dim hasta As String = Format(CDate(cab("FechaHorac").ToString()), "yyyy-MM-dd HH:mm:ss")
            Try
                ' Acceptances are counted by registration time between the box's opening and
                ' closing, not by box id. If this lookup fails, aceptados stays 0 and every
                ' electronic ticket is reported as not accepted.
                aceptados = ScalarInt("SELECT COUNT(*) FROM tbl_monitor_sunat_pe " & String.Format("WHERE estado_comprobante='ACEPTADO' AND fecha_registro BETWEEN '{0}' AND '{1}'", desde, hasta))
            Catch
            End Try
            If ticketsElectronicos - aceptados > 0 Then alertas.Add(String.Format("{0} ticket(s) NO aceptados por SUNAT", ticketsElectronicos - aceptados))
            ' Sales minus box movements, with differences up to 0.50 tolerated. Sales of 1000
            ' against 998 give +2, a missing-collections alert. Sales of 998 against 1000 give -2,
            ' which adds two lines.
            Dim diferencia As Decimal = ventaNeta - auditable
            If Math.Abs(diferencia) > 0.5D Then
                If diferencia < 0 Then
                    alertas.Add(String.Format("Movimientos exceden venta por S/ {0:N2}", Math.Abs(diferencia)))
                    alertas.Add("(anticipos a pedidos por aplicar)")
                Else
                    alertas.Add(String.Format("Faltan cobros por S/ {0:N2}", diferencia))
                End If
            End If
        Catch
        End Try
        If alertas.Count > 0 Then
            PrintBoldLine(eCentre & "** ATENCION **")
            PrintA(eLeft)
            For Each alerta As String In alertas
                Print("- " & alerta)
            Next
            Print(LineaSimple(62))
        End If

        ' Documentos anulados
        Try
            ' Voided documents for this box are read from the audit table in time order. Any error
            ' skips the whole section silently.
            Dim sqlAnulados As String = "SELECT DATE_FORMAT(fecha_anulacion,'%H:%i') hr, tipo_doc td,        id_terminal_pos serie, id_venta nro,        LEFT(IFNULL(nombre_cliente,''),24) cli,        monto_total mt, pago_efectivo ef   FROM tbl_auditoria_anulaciones " & String.Format(" WHERE id_caja={0} ", id) & " ORDER BY fecha_anulacion"
            Dim dsAnulados As DataSet = BDTools.CargaDS(sqlAnulados)
            If dsAnulados.Tables(0).Rows.Count > 0 Then
                PrintBoldLine(eCentre & "DOCUMENTOS ANULADOS (auditoria)")
                PrintA(eLeft)
                Dim totalAnulado As Decimal = 0D
                Dim totalEfectivo As Decimal = 0D
                Dim cantEfectivo As Integer = 0
                For Each fila As DataRow In dsAnulados.Tables(0).Rows
                    Dim td As String = fila("td").ToString()
                    Dim tipo As String = SwitchTipoDoc(td)
                    ' Val yields numbers for the format, so type 01 with serie 1 and nro 45 prints
                    ' as FAC 001-000045.
                    Dim doc As String = String.Format("{0} {1:000}-{2:000000}", tipo, Val(fila("serie")), Val(fila("nro")))
                    Dim monto As Decimal = Convert.ToDecimal(fila("mt"))
                    Dim cliente As String = fila("cli").ToString()
                    ' ef = 1 marks a cash-paid document. These also go into a separate count and
                    ' total printed after the grand total.
                    Dim enEfectivo As Boolean = Convert.ToInt32(fila("ef")) = 1
                    totalAnulado += monto
                    If enEfectivo Then
                        cantEfectivo += 1
                        totalEfectivo += monto
                    End If
                    Print(String.Format("{0}  {1}{2}", fila("hr"), doc, If(enEfectivo, "  EF", "")))
                    If cliente.Length > 0 Then Print("  " & cliente)
                    Print(FilaMonto("  Monto", monto, 62))
                Next
                Print(LineaSimple(62))
                PrintBoldLine(FilaMonto(String.Format("TOTAL {0} anulacion(es)", dsAnulados.Tables(0).Rows.Count), totalAnulado, 62))
                If cantEfectivo > 0 Then Print(FilaMonto(String.Format("  de las cuales EFECTIVO ({0})", cantEfectivo), totalEfectivo, 62))
                Print(LineaSimple(62))
            End If
            dsAnulados.Dispose()
        Catch
        End Try

        Print("")
        PrintBoldLine(eCentre & "*** FIN DE CIERRE ***")
        Print(eCentre & Format(Now, "dd/MM/yyyy HH:mm"))
        Print("")
        Print("")
        Print("")
        ' EndPrint cuts and closes the session opened at the start of this routine.
        EndPrint(True)
    End Sub

    Private Sub PrintBoldLine(ByVal line As String)
        ' Emphasis is switched on before the line and off after it, so the style does not carry
        ' into the next line.
        PrintA(Chr(27) & "E" & Chr(1))
        Print(line)
        PrintA(Chr(27) & "E" & Chr(0))
    End Sub

    Private Function LineaSimple(ByVal ancho As Integer) As String
        ' Returns ancho copies of the character, so 62 gives 62 dashes.
        Return "".PadRight(ancho, "-"c)
    End Function

    Private Function LineaDoble(ByVal ancho As Integer) As String
        Return "".PadRight(ancho, "="c)
    End Function

    Private Function FilaLabel(ByVal label As String, ByVal valor As String, ByVal ancho As Integer) As String
        ' The label plus colon is padded to 11 and the value is cut to fill the rest: with ancho
        ' 62, "SUCURSAL:" takes 11 and the value at most 51. Labels of 11 or more characters get
        ' no padding, which leaves less room for the value.
        Dim etiqueta As String = (label & ":").PadRight(11, " "c)
        Dim resto As Integer = ancho - etiqueta.Length
        If valor.Length > resto Then valor = valor.Substring(0, resto)
        Return etiqueta & valor
    End Function

    Private Function FilaMonto(ByVal label As String, ByVal valor As Decimal, ByVal ancho As Integer) As String
        ' The amount sits at the right and the label at the left: "1,234.50" has 8 characters, so
        ' the label gets 62 - 8 - 1 = 53 columns, padded or truncated, plus one space. Negative
        ' amounts keep their minus sign.
        Dim monto As String = Format(valor, "##,##0.00")
        Dim resto As Integer = ancho - monto.Length - 1
        If label.Length > resto Then label = label.Substring(0, resto)
        Return label.PadRight(resto, " "c) & " " & monto
    End Function

    Private Function FilaMonto(ByVal label As String, ByVal valor As Integer, ByVal ancho As Integer) As String
        ' Integer overload for counts such as tickets, which therefore print with two decimals,
        ' for example 12.00.
        Return FilaMonto(label, CDec(valor), ancho)
    End Function

    Private Function SwitchTipoDoc(ByVal td As String) As String
        ' Known document codes become short abbreviations. Any other code, including an empty one,
        ' is returned unchanged.
        Select Case td
            Case "01"
                Return "FAC"
            Case "03"
                Return "BOL"
            Case "07"
                Return "NC"
            Case "08"
                Return "ND"
            Case "50"
                Return "PED"
            Case Else
                Return td
        End Select
    End Function

    Private Function ScalarDec(ByVal sql As String) As Decimal
        ' Nothing, blank text (a DBNull result becomes an empty string) and unparseable text all
        ' give 0, so an empty aggregate reads as zero. Parsing uses the current culture.
        Dim valor As Object = Conexion.BuscarDato(sql, 0)
        If valor Is Nothing OrElse String.IsNullOrWhiteSpace(valor.ToString()) Then
            Return 0D
        Else
            Dim resultado As Decimal
            If Decimal.TryParse(valor.ToString(), resultado) Then
                Return resultado
            Else
                Return 0D
            End If
        End If
    End Function

    Private Function ScalarInt(ByVal sql As String) As Integer
        ' Only Nothing is checked explicitly. Blank or non-integer text, including "3.0", also
        ' gives 0 because TryParse leaves resultado at 0 when it fails.
        Dim valor As Object = Conexion.BuscarDato(sql, 0)
        If valor Is Nothing Then
            Return 0
        Else
            Dim resultado As Integer
            Integer.TryParse(valor.ToString(), resultado)
            Return resultado
        End If
    End Function

    Private Sub EImpCajESCViejo(ByVal id As Integer, ByVal Impresora As String)
        ' Any runtime error jumps to L0, which only shows the error text.
        On Error GoTo L0
        ' Header query grouped by method and reference. Only the first row's Serie, dates and
        ' Total are used.
        Dim sql As String = "select  h.Serie,Fecha, Horaa,ifnull(FechaHorac,now()) FechaHorac,count(m.id) id, CASE WHEN GRUPO=0 THEN 'Entrada' else 'Salida' end Clase, tipo,sum(monto*comporta) Importe, Total ,case when monto>0 then descripcion else referencia end descripcion, REFERENCIA from ((tbl_cajah h left join tbl_cajad d on h.id=d.id) left join tbl_metodos m on m.id=id_medio) where h.id=" & id & " group by m.id, REFERENCIA ORDER BY GRUPO,sec"
        Dim hOp As String = "OP."
        Dim hForma As String = "FORMA DE PAGO"
        Dim hImporte As String = "IMPORTE"
        Dim hTotal As String = "TOTAL CAJA "
        ' Resets the shared Anticipado flag at the start of the job.
        Anticipado = False
        PrinterName = Impresora
        StartPrint()
        PrintA(eClear)
        PrintA(eClear)
        PrintA(Chr(27) & "0")
        PrintA(Chr(27) & "x" & Chr(0))
        PrintA(eBigCharOff)
        Dim ds As New DataSet
        ds = BDTools.CargaDS(sql)
        If ds.Tables(0).Rows.Count > 0 Then
            Dim dsEmp As New DataSet
            dsEmp = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")
            If dsEmp.Tables(0).Rows.Count = 1 Then
                Print(eCentre & dsEmp.Tables(0).Rows(0)(1).ToString())
                Print(eCentre & "RUC:" & dsEmp.Tables(0).Rows(0)(0).ToString())
                Print(eCentre & dsEmp.Tables(0).Rows(0)(4).ToString())
                Print(eCentre & dsEmp.Tables(0).Rows(0)(2).ToString())
                Print(eCentre & dsEmp.Tables(0).Rows(0)(3).ToString())
                Print(eCentre & dsEmp.Tables(0).Rows(0)(6).ToString())
                Print("")
            End If
            dsEmp.Dispose()
            PrintA(Chr(27) & "x" & Chr(0))
            Dim titulo As String = "CIERRE CAJA SERIE " & ds.Tables(0).Rows(0)("Serie").ToString().PadLeft(3, "0"c)
            Print("-".PadRight(ANCHO_DESC, "-"c))
            Print(eCentre & titulo)
            Print("-".PadRight(ANCHO_DESC, "-"c))
            PrintA(eBigCharOff)
            PrintA(Chr(27) & "x" & Chr(0))
            ' Writes the branch name for this series into Conexion.NombreSucursal before printing
            ' it.
            Conexion.NombreSucursal = Conexion.BuscarDato("select descripcion from tbl_terminales where id=" & ds.Tables(0).Rows(0)("serie").ToString() & " and tipdoc='03'", 0)
            Print("SUCURSAL: " & Conexion.NombreSucursal)
            Print("FECHA HORA APERTURA: " & Format(CDate(ds.Tables(0).Rows(0)("Fecha").ToString()), "dd/MM/yyyy") & " " & Format(CDate(ds.Tables(0).Rows(0)("Horaa").ToString()), "HH:mm"))
            Print("FECHA HORA CIERRE: " & Format(CDate(ds.Tables(0).Rows(0)("FechaHorac").ToString()), "dd/MM/yyyy HH:mm"))
            ' Prints the logged-in user, not the user recorded on the box.
            Print("USUARIO:" & BDTools._usuarioLogueado.ToUpper())
            Print("")
            Print("-".PadRight(ANCHO_DESC, "-"c))
            Print(eCentre & "INGRESOS Y EGRESOS EN EFECTIVO")
            Print("-".PadRight(ANCHO_DESC, "-"c))
            ' The header is built from three sends so the columns line up: OP., then the method
            ' label right-aligned to 18, then IMPORTE right-aligned to 19.
            PrintA(hOp)
            PrintA(hForma.PadLeft(18, " "c))
            Print(hImporte.PadLeft(19, " "c))
            Dim vacio As Boolean = False
            Dim dsMov As New DataSet
            ' The cash section takes methods with grupo 1 or cash medio 1. Cash rows are grouped
            ' by description and all other rows by reference.
            sql = "select  h.Serie,Fecha, Horaa,ifnull(FechaHorac,now()) FechaHorac,count(m.id) id, CASE WHEN GRUPO=0 THEN 'Entrada' else 'Salida' end Clase, tipo,sum(monto*comporta) Importe, Total ,case when monto>0 then descripcion else referencia end descripcion, REFERENCIA from ((tbl_cajah h left join tbl_cajad d on h.id=d.id) left join tbl_metodos m on m.id=id_medio) where h.id=" & id & " and  (grupo=1 or id_medio=1) group by m.id, case when id_medio=1 then descripcion else referencia end ORDER BY GRUPO,sec"
            dsMov = BDTools.CargaDS(sql)
            Dim totalCaja As String
            If dsMov.Tables(0).Rows.Count > 0 Then
                Dim totalEfectivo As Double = 0
                Print("-".PadRight(ANCHO_DESC, "-"c))
                For Each fila As Object In dsMov.Tables(0).Rows
                    ' Descriptions are padded and then cut to 28 characters, and counts print with
                    ' at least two digits through ###00.
                    Dim desc As String = Left(fila("descripcion").ToString().PadRight(29, " "c), 28)
                    PrintA(Format(fila("id"), "###00"))
                    PrintA(" " & desc)
                    Dim referencia As String = fila("referencia").ToString()
                    ' A row whose reference is Vacio prints no amount, is left out of the total,
                    ' and marks the box as having no movement.
                    If referencia <> "Vacio" Then
                        Dim importe As String = Format(CDbl(fila("importe")), "###,##0.00")
                        totalEfectivo += CDbl(fila("importe"))
                        Print(importe.PadLeft(9, " "c))
                    Else
                        vacio = True
                    End If
                Next
                Print("-".PadRight(ANCHO_DESC, "-"c))
                PrintA("TOTAL EN EFECTIVO".PadLeft(22, " "c))
                Dim sTotal As String = Format(totalEfectivo, "###,##0.00")
                Print(sTotal.PadLeft(18, " "c))
            End If
            dsMov.Dispose()
            Print("")
            ' The second section lists non-cash methods with grupo 0 and sums plain monto rather
            ' than monto*comporta.
            sql = "select  h.Serie,Fecha, Horaa,ifnull(FechaHorac,now()) FechaHorac,count(m.id) id, CASE WHEN GRUPO=0 THEN 'Entrada' else 'Salida' end Clase, tipo,sum(monto) Importe, Total ,case when monto>0 then descripcion else referencia end descripcion, REFERENCIA from ((tbl_cajah h left join tbl_cajad d on h.id=d.id) left join tbl_metodos m on m.id=id_medio) where h.id=" & id & " and  (grupo=0 AND id_medio<>1) group by m.id, REFERENCIA ORDER BY GRUPO,sec"
            dsMov = BDTools.CargaDS(sql)
            If dsMov.Tables(0).Rows.Count > 0 Then
                Print("-".PadRight(ANCHO_DESC, "-"c))
                Print(eCentre & "OTROS MEDIOS DE PAGO")
                Print("-".PadRight(ANCHO_DESC, "-"c))
                PrintA(hOp)
                PrintA(hForma.PadLeft(18, " "c))
                Print(hImporte.PadLeft(19, " "c))
                Dim totalOtros As Double = 0
                Print("-".PadRight(ANCHO_DESC, "-"c))
                For Each fila As Object In dsMov.Tables(0).Rows
                    Dim desc As String = Left(fila("descripcion").ToString().PadRight(29, " "c), 28)
                    PrintA(Format(fila("id"), "###00"))
                    PrintA(" " & desc)
                    Dim referencia As String = fila("referencia").ToString()
                    If referencia <> "Vacio" Then
                        Dim importe As String = Format(CDbl(fila("importe")), "###,##0.00")
                        totalOtros += CDbl(fila("importe"))
                        Print(importe.PadLeft(9, " "c))
                    Else
                        vacio = True
                    End If
                Next
                Print("-".PadRight(ANCHO_DESC, "-"c))
                PrintA("TOTAL OTROS PAGOS".PadLeft(22, " "c))
                Dim sOtros As String = Format(totalOtros, "###,##0.00")
                Print(sOtros.PadLeft(18, " "c))
            End If
            dsMov.Dispose()
            totalCaja = ""
            ' The box total from the header row prints only when no Vacio row was found. Otherwise
            ' a message is printed, indented by the number of spaces Conexion.Espacios returns for
            ' its length.
            If Not vacio Then
                Print("-".PadRight(ANCHO_DESC, "-"c))
                totalCaja = Format(CDbl(ds.Tables(0).Rows(0)("total")), "###,##0.00")
                PrintA(hTotal.PadLeft(22, " "c))
                Print(totalCaja.PadLeft(18, " "c))
                Print("-".PadRight(ANCHO_DESC, "-"c))
            Else
                Dim mensaje As String = "**** No hubo mivimiento de caja ****"
                Print(Space(Conexion.Espacios(CStr(mensaje.ToUpper().Trim().Length))) & mensaje.ToUpper())
                Print("-".PadRight(ANCHO_DESC, "-"c))
            End If
            Print("")
            Print(eCentre & "*********** FIN **********")
            Print("")
            Print("")
        End If
        ds.Dispose()
        EndPrint(True)
        Exit Sub
L0:
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Prirorio Negocios")
    End Sub

    Public Sub EImpBolESC(ByVal TDoc As String, ByVal Serie As Integer, ByVal Correlativo As Integer, ByVal Impresora As String, ByVal Cadena As String)
        ' Any runtime error jumps to L0, which only shows the error text.
        On Error GoTo L0
        ' Detail rows with flag P, B, R or V. P sorts as 'A' so those rows come first, followed by
        ' the other flags, then by parent and line sequence.
        Dim sql As String = "select * from vw_detalleventa where tipdoc=" & Esc(TDoc) & " and serie=" & Serie & " and documento=" & Correlativo & " AND flag in('P','B','R','V')  ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
        Anticipado = False
        Dim ds As New DataSet
        ds = BDTools.CargaDS(sql)
        If ds.Tables(0).Rows.Count > 0 Then
            PrinterName = Impresora
            StartPrint()
            PrintA(eClear)
            PrintA(eClear)
            PrintA(Chr(27) & "0")
            PrintA(Chr(27) & "x" & Chr(0))
            PrintA(Chr(27) & "R" & Chr(12))
            PrintA(Chr(27) & "M")
            ' Moneda 1 selects SOLES with S/.; any other value selects dollars with USD.
            Dim moneda As String = CStr(IIf(ds.Tables(0).Rows(0)("Moneda") = 1, "SOLES", "DOLARES AMERICANOS"))
            Dim simbolo As String = CStr(IIf(ds.Tables(0).Rows(0)("Moneda") = 1, "S/.", "USD"))
            For i As Integer = 1 To 2
                Print("")
            Next
            PrintA(Chr(27) & "x" & Chr(1))
            ' Positions are set with moveXY, and each printed line is built from PrintA segments
            ' ended by one Print.
            Print(moveXY(48, 1) & "BOLETA DE VENTA ELECTRONICA")
            Print(moveXY(85, 1) & "B" & ds.Tables(0).Rows(0)("Serie").ToString().PadLeft(3, "0"c) & "-" & ds.Tables(0).Rows(0)("Documento").ToString().PadLeft(7, "0"c))
            PrintA(eBigCharOff)
            Print("")
            Print("")
            Dim sucursal As String = Conexion.BuscarDato("SELECT CONCAT(DESCRIPCION,' - ',DIRECCION,' Tel: ', telefonos)  sucu FROM TBL_TERMINALES WHERE ID=" & Serie & " AND TIPDOC=" & Esc(TDoc), 0)
            Print("")
            Print(moveXY(0, 0) & sucursal)
            PrintA(Chr(27) & "x" & Chr(0))
            PrintA(moveXY(0, 0) & "FECHA     : " & Format(CDate(ds.Tables(0).Rows(0)("Fecha").ToString()), "dd/MM/yyyy"))
            Print(moveXY(85, 0) & "MONEDA     : " & moneda)
            PrintA(moveXY(0, 0) & "CLIENTE   : " & ds.Tables(0).Rows(0)("RazonSocial").ToString())
            PrintA(moveXY(45, 1) & "DNI/CE     : " & ds.Tables(0).Rows(0)("ruc").ToString())
            Print(moveXY(130, 1) & "COND. PAGO : " & ds.Tables(0).Rows(0)("CondPago").ToString())
            Dim direccion As String = ds.Tables(0).Rows(0)("Direccion").ToString() & " " & Conexion.BuscarDato("SELECT CONCAT(DISTRITO,' ', pROVINCIA,' ', rEGION,' ', pAIS) Direccion FROM vw_ubigeo WHERE ID='" & ds.Tables(0).Rows(0)("id_ubigeo").ToString() & "'", 0)
            PrintA(moveXY(0, 0) & "DIRECCION : " & direccion)
            Print(moveXY(45, 1) & "VENDEDOR   : " & Conexion.BuscarDato("select ifnull((SELECT NOMBRES FROM  tbl_vendedores WHERE ID='" & ds.Tables(0).Rows(0)("id_vendedor").ToString() & "'),'')", 0))
            Dim bonificacionImpresa As Boolean = False
            PrintDashes()
            PrintA(eBigCharOff)
            PrintA(Chr(27) & "x" & Chr(1))
            PrintA("CANTIDAD")
            PrintA(moveXY(40, 0) & "DESCRIPCION")
            PrintA(moveXY(110, 1) & "PRECIO " & simbolo)
            Print(moveXY(160, 1) & "IMPORTE " & simbolo)
            PrintA(Chr(27) & "x" & Chr(0))
            PrintDashes()
            PrintA(eBigCharOff)
            For Each fila As Object In ds.Tables(0).Rows
                ' The free-transfer caption prints once, before the first B, R or V row. Because P
                ' rows sort first, it separates the P rows from the rest.
                If fila("flag").ToString() = "B" Or fila("flag").ToString() = "R" Or fila("flag").ToString() = "V" Then
                    If Not bonificacionImpresa Then
                        Print(moveXY(40, 0) & "BONIFICACION-TRANSFERENCIA GRATUITA (Art. 2 Núm. 3 del reglamente de ley del IGV)")
                        bonificacionImpresa = True
                    End If
                End If
                ' Article id 000000A marks the sale as applying an advance, which later suppresses
                ' the comments line.
                If Not Anticipado And fila("id_Articulo").ToString() = "000000A" Then
                    Anticipado = True
                End If
                Dim descripcion As String = fila("id_Articulo").ToString().Trim() & " " & fila("Descripcion").ToString().Trim()
                PrintA(moveXY(40, 0) & descripcion)
                PrintA(moveXY(80, 1) & fila("umedida").ToString())
                PrintA(moveXY(0, 0) & Format(CDbl(fila("Cantidad")), "##0.00").Trim().PadLeft(7, " "c))
                PrintA(moveXY(80, 1) & Numbersp(CStr(fila("Precio"))))
                Print(moveXY(130, 1) & Numbersp(fila("Importe").ToString()))
            Next
            Dim dsAnticipos As New DataSet
            ' Loads the advances applied to this document, each labelled with the advance's own
            ' document.
            dsAnticipos = BDTools.CargaDS("select concat('ANTICIPO ',(select concat(td,' ',Documento) as doc from tbl_anticipos a where a.corr=SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr, '-', 1), '-', -1))) doc, Monto from tbl_antiaplicados b where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and TD=" & TDoc & "")
            If dsAnticipos.Tables(0).Rows.Count > 0 Then
                For Each fila As Object In dsAnticipos.Tables(0).Rows
                    PrintA(moveXY(40, 0) & fila("doc").ToString())
                    ' Each advance is shown negated with tax added at FactorIGV percent: 100 at 18
                    ' gives -118.00, which Numbersp parses again and pads.
                    Print(moveXY(130, 1) & Numbersp(Format(CDbl(fila("monto")) * (1 + Conexion.FactorIGV / 100) * -1, "##,##0.00")))
                Next
            End If
            dsAnticipos.Dispose()
            Dim venta As Double = CDbl(ds.Tables(0).Rows(0)("Venta"))
            PrintDashes()
            PrintA(eBigCharOff)
            ' The total in words uses the amount rounded to two decimals and is followed by the
            ' currency name.
            Dim enLetras As String = MoneyToText.Enletras(CDec(Format(venta, "#######0.00"))) & " " & moneda
            PrintA(Chr(27) & "x" & Chr(1))
            PrintA(moveXY(0, 0) & enLetras)
            PrintA(Chr(27) & "x" & Chr(0))
            PrintA(moveXY(105, 1) & "TOTAL      " & simbolo)
            Print(moveXY(130, 1) & Numbersp(CStr(venta)))
            Print(moveXY(100, 1) & "====================================")
            Dim comentarios As String = ds.Tables(0).Rows(0)("Comentarios").ToString()
            If Not Anticipado Then
                PrintA(moveXY(0, 0) & comentarios)
            End If
            ' The dispatch line needs observaciones = "1" in the sale header and a date in
            ' FechaDespacho. Pipes in Tramo2 become spaces.
            If Conexion.BuscarDato("SELECT observaciones FROM TBL_VENTAH where tipdoc=" & Esc(TDoc) & " and id_terminal=" & Serie & " and id_venta=" & Correlativo & "", 0) = "1" Then
                If IsDate(ds.Tables(0).Rows(0)("FechaDespacho")) Then
                    PrintA(moveXY(60, 0) & "FECHA DE DESPACHO: " & Format(CDate(ds.Tables(0).Rows(0)("FechaDespacho")), "dd/MM/yyyy") & " EN " & ds.Tables(0).Rows(0)("Tramo2").ToString().Replace("|", " "))
                End If
            End If
            Print("")
            Dim leyenda As String = UCase("Representacion impresa de la boleta de venta electronica, consulte en www.efact.pe")
            Print(moveXY(0, 0) & leyenda)
            ' CR plus form feed ejects the page before EndPrint adds its own feed and cut.
            Print(vbCr & Chr(12))
            EndPrint(True)
        End If
        ds.Dispose()
        Exit Sub
L0:
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Prirorio Negocios")
    End Sub

    Public Function ImpAtencion(ByVal Impresora As String, Optional ByVal Lugar As Integer = 1) As Object
        Dim ds As New DataSet
        ' Pending items (estado 0) of the current order held in Conexion.Lblterminal and
        ' LblCorrelativo, limited to area Lugar.
        ds = BDTools.CargaDS("select * from vw_mesaspedido where Serie=" & Conexion.Lblterminal & " and Documento=" & Conexion.LblCorrelativo & " and estado=0  and Origen=" & Lugar & "")
        If ds.Tables(0).Rows.Count > 0 Then
            PrinterName = Impresora
            StartPrint()
            PrintA(eClear)
            PrintA(eClear)
            PrintA(Chr(27) & "0")
            PrintA(Chr(27) & "x" & Chr(0))
            Dim titulo As String = "*** NUEVA ORDEN *** "
            Print(eCentre & titulo)
            PrintA(eBigCharOff)
            Print(eLeft)
            ' The order number is built from columns 1 and 2 by position and padded with Right to
            ' 3 and 6 digits: 5 and 123 give 005-000123.
            Print("PEDIDO Nro. " & Right("000" & ds.Tables(0).Rows(0)(1).ToString(), 3) & "-" & Right("000000" & ds.Tables(0).Rows(0)(2).ToString(), 6) & Space(5) & "AREA: " & Conexion.BuscarDato("SELECT IFNULL((select descripcion from tbl_atencion where id=" & Lugar & "),'NINGUNO')", 0))
            Print("Fecha/Hora: " & Conexion.BuscarDato("select now()", 0) & Space(10))
            ' The table number is read from column 31 by position.
            Print("Mesa: " & ds.Tables(0).Rows(0)(31).ToString())
            Print("ATENDIDO POR: " & BDTools._usuarioLogueado)
            Print("")
            Dim hCant As String = "CANTIDAD"
            Dim hDesc As String = "DESCRIPCION"
            Print("------------------------------------------")
            PrintA(hCant.PadLeft(5, " "c))
            Print(hDesc.PadLeft(COL_IMPORTE, " "c))
            Print("------------------------------------------")
            For Each fila As Object In ds.Tables(0).Rows
                ' The quantity is already padded to 6, so the later PadLeft(5) never changes it.
                Dim cant As String = Format(CDbl(fila("Cantidad")), "##,##0.00").Trim().PadLeft(6, " "c)
                PrintA(cant.PadLeft(5, " "c))
                ' Descriptions and comments are cut to 30 characters and right-aligned to 35.
                Dim desc As String = Left(fila("Descripcion").ToString().Trim().PadRight(30, " "c), 30)
                Print(desc.PadLeft(35, " "c))
                If fila("Comentarios").ToString().Trim().Length > 0 Then
                    desc = Left(fila("Comentarios").ToString().Trim().PadRight(30, " "c), 30)
                    Print(desc.PadLeft(35, " "c))
                End If
            Next
            Print("------------------------------------------")
            Print("")
            Print("")
            Print("")
            Print("")
            ' The corte sequence goes out before EndPrint, which then adds its own feeds and cut.
            Dim corte As String = Convert.ToString(Chr(29))
            Print(corte & "V" & Chr(1))
            EndPrint(True)
            ' After printing, only items whose article is on this area's menu move from estado 0
            ' to 4; items from other areas stay at 0.
            BDTools.UpdateRegistrosS("update tbl_pedidod set estado=4 where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Conexion.LblCorrelativo & " and estado=0 and id_articulo in(select id_articulo from tbl_menurest where id_atencion =" & Lugar & ") ")
        End If
        ' Returns True only when rows were found and printed, boxed as Object.
        Dim impreso As Boolean = ds.Tables(0).Rows.Count > 0
        ds.Dispose()
        Return impreso
    End Function

    Public Function ImpVoucher(ByVal Almacen As Integer, ByVal Clase As String, ByVal Voucher As Integer, ByVal Impresora As String) As Object
        Dim ds As New DataSet
        ' Voucher lines for the warehouse, movement class and voucher number, with Clase quoted
        ' through Esc.
        ds = BDTools.CargaDS("select * from vw_inventad where id_almacen=" & Almacen & " and ClaseMov=" & Esc(Clase) & " and voucher=" & Voucher & "")
        If ds.Tables(0).Rows.Count > 0 Then
            PrinterName = Impresora
            StartPrint()
            PrintA(eClear)
            PrintA(eClear)
            PrintA(Chr(27) & "0")
            PrintA(Chr(27) & "x" & Chr(0))
            ' The title uses the class in upper case, and the voucher number follows on its own
            ' centred line.
            Dim titulo As String = "*** VOUCHER DE " & Clase.ToUpper() & " *** "
            Print(eCentre & titulo)
            Print(eCentre & Voucher)
            Print(eBigCharOff)
            Print(eLeft)
            ' The header fields all come from the first row.
            Print("Fecha/Hora  : " & Format(CDate(ds.Tables(0).Rows(0)("Fecha")), "dd/MM/yyyy") & " " & ds.Tables(0).Rows(0)("Hora").ToString())
            Print("Operacion   : " & ds.Tables(0).Rows(0)("TipMov").ToString())
            Print("Almacen     : " & ds.Tables(0).Rows(0)("Almacen").ToString())
            Print("Generado por: " & ds.Tables(0).Rows(0)("Usuario").ToString())
            Print("Referencia 1: " & ds.Tables(0).Rows(0)("Referencia1").ToString())
            Print("Referencia 2: " & ds.Tables(0).Rows(0)("Referencia2").ToString())
            Print("Referencia 3: " & ds.Tables(0).Rows(0)("Referencia3").ToString())
            Print("")
            Dim hCant As String = "CANTIDAD"
            Dim hDesc As String = "DESCRIPCION"
            Print("------------------------------------------")
            PrintA(hCant.PadLeft(5, " "c))
            Print(hDesc.PadLeft(COL_IMPORTE, " "c))
            Print("------------------------------------------")
            For Each fila As Object In ds.Tables(0).Rows
                Dim cant As String = Format(CDbl(fila("Cantidad")), "##,##0.00").Trim().PadLeft(6, " "c)
                PrintA(cant.PadLeft(5, " "c))
                Dim desc As String = Left(fila("Descripcion").ToString().Trim().PadRight(30, " "c), 30)
                Print(desc.PadLeft(35, " "c))
            Next
            Print("------------------------------------------")
            Print("")
            Print("")
            Print("")
            Print("")
            Dim corte As String = Convert.ToString(Chr(29))
            Print(corte & "V" & Chr(1))
            EndPrint(True)
        End If
        ds.Dispose()
        ' Returns True whether or not any rows were found.
        Return True
    End Function

End Module
