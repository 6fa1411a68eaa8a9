Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.qrcode

Public Class PDFCupon

    Private ReadOnly _fTitulo As New iTextSharp.text.Font(iTextSharp.text.Font.HELVETICA, 14, iTextSharp.text.Font.BOLD)
    Private ReadOnly _fValor As New iTextSharp.text.Font(iTextSharp.text.Font.HELVETICA, 22, iTextSharp.text.Font.BOLD)
    Private ReadOnly _fNormal As New iTextSharp.text.Font(iTextSharp.text.Font.HELVETICA, 9, iTextSharp.text.Font.NORMAL)
    Private ReadOnly _fBold As New iTextSharp.text.Font(iTextSharp.text.Font.HELVETICA, 10, iTextSharp.text.Font.BOLD)
    Private ReadOnly _fCodigo As New iTextSharp.text.Font(iTextSharp.text.Font.COURIER, 15, iTextSharp.text.Font.BOLD)
    Private ReadOnly _fChica As New iTextSharp.text.Font(iTextSharp.text.Font.HELVETICA, 7.5F, iTextSharp.text.Font.NORMAL)

    ''' <summary>
    ''' Genera el PDF del cupón en formato ticket térmico (80mm) y lo envía
    ''' a imprimir con el motor interno (Ghostscript + destino elegido).
    ''' Devuelve la ruta del PDF generado.
    ''' </summary>
    ''' <param name="impresora">Impresora destino ELEGIDA en la pantalla,
    ''' o vacío para usar la configurada/predeterminada de fallback.</param>
    ''' <param name="imprimir">False = no envía a impresión.</param>
    Public Function GenerarEImprimir(res As CuponService.ResultadoEmision,
            Optional impresora As String = "", Optional imprimir As Boolean = True) As String
        '---- datos del emisor
        Dim nomEmisor As String = Convert.ToString(Conexion.BuscarDato("SELECT IFNULL(NomComercial, Nombre) FROM tbl_empresa LIMIT 1", 0))
        Dim rucEmisor As String = Convert.ToString(Conexion.BuscarDato("SELECT id FROM tbl_empresa LIMIT 1", 0))
        If String.IsNullOrEmpty(nomEmisor) Then nomEmisor = "NANO Invoice"

        Dim carpeta As String = Declaraciones.Ruta & "\"
        If Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
        ' Hyphens are stripped from the coupon id to build a fixed file name, so printing the
        ' same coupon again overwrites its earlier PDF through FileMode.Create.
        Dim archivo As String = carpeta & "cupon_" & res.IdCupon.Replace("-", "") & ".pdf"

        '---------------------------------------------------------------------
        ' Tamaño del "ticket" = área imprimible de 72mm (204.0945 pt) en un
        ' rollo de 80mm, con alto fijo de ~200mm. La impresión la hace el
        ' motor interno al final (PrintPdf), no el visor del sistema.
        '---------------------------------------------------------------------
        Dim anchoRollo As Single = 204.0945F          ' 72mm a puntos
        ' The height is 200 mm × 72 / 25.4 = 566.93 pt and is fixed, so content taller than
        ' that continues on a second page.
        Dim altoTicket As Single = 566.92914F         ' ~200mm
        ' The margins are 6 pt left and right, 10 top and 6 bottom, leaving 192.09 pt of
        ' width. The 160 pt QR and the logo, at most 120 pt wide, fit inside it.
        Dim doc As New Document(New iTextSharp.text.Rectangle(anchoRollo, altoTicket), 6, 6, 10, 6)
        Dim fs As New FileStream(archivo, FileMode.Create)
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)
        doc.Open()

        ' Logo (opcional)
        Dim rLogo As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath),
            My.Application.Info.DirectoryPath & "\logos\logog.png", Declaraciones.LogoEmpresaPath)
        ' A missing logo file is skipped. An unreadable image is swallowed, so the voucher is
        ' still produced without a logo.
        If File.Exists(rLogo) Then
            Try
                Dim lo As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(rLogo)
                lo.ScaleToFit(120, 60)
                lo.Alignment = iTextSharp.text.Image.ALIGN_CENTER
                doc.Add(lo)
            Catch
            End Try
        End If

        '---------- ENCABEZADO ----------
        doc.Add(Centrado(nomEmisor, _fBold))
        doc.Add(Centrado("RUC " & rucEmisor, _fChica))
        doc.Add(Separador())

        '---------- BLOQUE DEL CUPÓN ----------
        doc.Add(Centrado("CUPÓN DE CONSUMO", _fTitulo))
        ' Any origin other than exactly "PREPAGADO" is labelled as courtesy.
        Dim origenNos As String = If(res.Origen = "PREPAGADO", "Prepagado", "Cortesía")
        doc.Add(Centrado(origenNos, _fNormal))
        doc.Add(New Paragraph(" ", _fChica))
        ' Valor destacado
        doc.Add(Centrado("S/ " & res.Valor.ToString("N2"), _fValor))
        doc.Add(Centrado("Válido hasta el " & res.Vencimiento.ToString("dd/MM/yyyy"), _fNormal))
        doc.Add(New Paragraph(" ", _fChica))

        '---- QR ----
        Dim qr As New BarcodeQRCode(res.CadenaQR, 160, 160, Nothing)
        Dim imgQR As iTextSharp.text.Image = qr.GetImage()
        imgQR.Alignment = iTextSharp.text.Image.ALIGN_CENTER
        doc.Add(imgQR)

        '---- CÓDIGO ----
        doc.Add(Centrado(res.IdCupon, _fCodigo))
        doc.Add(Separador())

        '---------- PIE ----------
        doc.Add(Centrado("Válido por una sola compra. Preséntelo al pagar.", _fChica))
        doc.Add(Centrado("El saldo no utilizado no es reembolsable.", _fChica))

        ' The document must be closed before printing, because closing is what finishes
        ' writing the PDF file.
        doc.Close()
        fs.Dispose()

        ' ---- impresión con el motor interno, a la impresora elegida ----
        If imprimir Then
            Try
                Dim dest As String = impresora
                ' An empty or blank printer falls back to this terminal's configured printer,
                ' then to the OS default. If both are empty, nothing is printed but the PDF
                ' path is still returned.
                If String.IsNullOrWhiteSpace(dest) Then dest = ImpresoraPorDefecto()
                If Not String.IsNullOrWhiteSpace(dest) Then
                    PrintPdf(archivo, dest, 1)
                End If
            Catch ex As Exception
                ' Print errors are logged and not rethrown, so the caller always receives the
                ' file path.
                EventLogHelper.LogError("PDFCupon: no se pudo imprimir", ex, res.IdCupon)
            End Try
        End If
        Return archivo
    End Function

    '---- párrafo centrado ----
    Private Function Centrado(texto As String, f As iTextSharp.text.Font) As Paragraph
        Return New Paragraph(texto, f) With {.Alignment = Element.ALIGN_CENTER}
    End Function

    '---- línea divisoria tipo ticket ----
    Private Function Separador() As Paragraph
        Return New Paragraph("- - - - - - - - - - - - - - - - - - - - - -", _fChica) With {.Alignment = Element.ALIGN_CENTER}
    End Function

    '-----------------------------------------------------------------------
    ' Resuelve la impresora configurada para esta terminal; si no hay,
    ' usa la impresora predeterminada del sistema operativo.
    '-----------------------------------------------------------------------
    Private Function ImpresoraPorDefecto() As String
        Try
            ' The row is keyed by machine name, with quotes doubled so the name stays a single
            ' SQL literal. Any query error falls through to the OS default.
            Dim dest As String = Convert.ToString(Conexion.BuscarDato(
                "SELECT Impresora FROM tbl_imprinters WHERE terminal = '" &
                My.Computer.Name.Replace("'", "''") & "' LIMIT 1", 0))
            If Not String.IsNullOrWhiteSpace(dest) Then Return dest
        Catch
        End Try
        Try
            ' A new PrinterSettings holds the system default printer. If that fails, an empty
            ' string is returned and printing is skipped.
            Return New System.Drawing.Printing.PrinterSettings().PrinterName
        Catch
            Return ""
        End Try
    End Function

    ' Imprime un documento usando el motor interno (Ghostscript
    ' .NET + destino a una SOLA impresora). No toca la impresora
    ' predeterminada de Windows ni diálogos del sistema.
    Private Sub PrintPdf(ByVal docName As String, ByVal impresora As String, ByVal copias As Integer)
        Using processor As New Ghostscript.NET.Processor.GhostscriptProcessor()
            ' Ghostscript takes the first argument as the program name, so "-empty" fills that
            ' slot. mswinpr2 with %printer% sends output straight to the named printer without
            ' a dialog, and BATCH/NOPAUSE make it exit after the file.
            Dim switches As New List(Of String) From {
                "-empty",
                "-dPrinted",
                "-dBATCH",
                "-dNOPAUSE",
                "-dQUIET",
                "-sFONTPATH=" & System.Environment.GetFolderPath(System.Environment.SpecialFolder.Fonts),
                "-dSAFER",
                "-dNumCopies=" & copias,
                "-dTextAlphaBits=4",
                "-dGraphicsAlphaBits=4",
                "-r300",
                "-dInterpolateImages=true",
                "-dNOSUBSTDEVICECOLORS",
                "-sDEVICE=mswinpr2",
                "-sOutputFile=%printer%" & impresora,
                "-f",
                docName
            }
            processor.StartProcessing(switches.ToArray(), Nothing)
        End Using
    End Sub

End Class
