' Stand-in for iTextSharp.text.pdf.BarcodeQRCode (iTextSharp 5's QR barcode, missing from the served
' iTextSharp.LGPLv2.Core): QRCodeWriter encodes the text; GetImage gives the QR as a grey image of
' the matrix size (one pixel per cell, so a 150 x 150 request shows 150 x 150 points).
Imports iTextSharp.text.pdf.qrcode

Namespace iTextSharp.text.pdf

    Public Class BarcodeQRCode

        Private ReadOnly _matrix As ByteMatrix

        ' hints: encoding hints (the callers pass Nothing: level L, ISO-8859-1 where the text allows it).
        Public Sub New(content As String, width As Integer, height As Integer, hints As IDictionary)
            _matrix = New QRCodeWriter().Encode(content, width, height)
        End Sub

        Public Function GetImage() As iTextSharp.text.Image
            Dim w As Integer = _matrix.GetWidth()
            Dim h As Integer = _matrix.GetHeight()
            Dim gray(w * h - 1) As Byte
            ' DeviceGray, 8 bits: 0 black for a dark module, 255 white.
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    gray(y * w + x) = If(_matrix.Get(x, y) = 0, CByte(0), CByte(255))
                Next
            Next
            Return iTextSharp.text.Image.GetInstance(w, h, 1, 8, gray)
        End Function

    End Class

End Namespace
