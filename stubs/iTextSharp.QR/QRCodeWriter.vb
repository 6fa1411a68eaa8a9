' Stand-in for iTextSharp.text.pdf.qrcode.QRCodeWriter (iTextSharp 5's QR encoder, missing from the served
' iTextSharp.LGPLv2.Core): encodes the text with the served QRCoder package (error correction level L,
' 4-module quiet zone) and scales the symbol into a ByteMatrix of at least width x height, centred.
Imports QRCoder

Namespace iTextSharp.text.pdf.qrcode

    Public NotInheritable Class QRCodeWriter

        Private Const Dark As SByte = 0
        Private Const Light As SByte = -1

        Public Function Encode(contents As String, width As Integer, height As Integer) As ByteMatrix
            Dim modules As List(Of BitArray)
            Using generator As New QRCodeGenerator()
                Using data As QRCodeData = generator.CreateQrCode(contents, QRCodeGenerator.ECCLevel.L)
                    modules = data.ModuleMatrix
                End Using
            End Using

            ' The module grid already holds the quiet zone around the symbol.
            Dim inputSize As Integer = modules.Count
            Dim outputWidth As Integer = Math.Max(width, inputSize)
            Dim outputHeight As Integer = Math.Max(height, inputSize)
            Dim multiple As Integer = Math.Min(outputWidth \ inputSize, outputHeight \ inputSize)
            Dim left As Integer = (outputWidth - inputSize * multiple) \ 2
            Dim top As Integer = (outputHeight - inputSize * multiple) \ 2

            Dim output As New ByteMatrix(outputWidth, outputHeight)
            For y As Integer = 0 To outputHeight - 1
                For x As Integer = 0 To outputWidth - 1
                    output.Set(x, y, Light)
                Next
            Next
            For row As Integer = 0 To inputSize - 1
                For col As Integer = 0 To inputSize - 1
                    If modules(row)(col) Then
                        For dy As Integer = 0 To multiple - 1
                            For dx As Integer = 0 To multiple - 1
                                output.Set(left + col * multiple + dx, top + row * multiple + dy, Dark)
                            Next
                        Next
                    End If
                Next
            Next
            Return output
        End Function

    End Class

End Namespace
