' Stand-in for iTextSharp.text.pdf.qrcode.ByteMatrix (iTextSharp 5's QR module grid, missing from the
' served iTextSharp.LGPLv2.Core): a width x height grid of cells, 0 for a dark module, -1 for a light one.
Namespace iTextSharp.text.pdf.qrcode

    Public NotInheritable Class ByteMatrix

        Private ReadOnly _width As Integer
        Private ReadOnly _height As Integer
        Private ReadOnly _cells As SByte(,)

        Public Sub New(width As Integer, height As Integer)
            _width = width
            _height = height
            _cells = New SByte(height - 1, width - 1) {}
        End Sub

        Public Function GetWidth() As Integer
            Return _width
        End Function

        Public Function GetHeight() As Integer
            Return _height
        End Function

        Public Function [Get](x As Integer, y As Integer) As SByte
            Return _cells(y, x)
        End Function

        Friend Sub [Set](x As Integer, y As Integer, value As SByte)
            _cells(y, x) = value
        End Sub

    End Class

End Namespace
