Imports iTextSharp.text
Imports iTextSharp.text.pdf

''' <summary>
''' Pie de página del reporte PDF de cierre de caja (CierredeCaja.GenerarReporteCierreCaja):
''' en cada página, una línea fina, la fecha y hora de emisión a la izquierda y el número de
''' página a la derecha, dentro del margen inferior del documento.
''' </summary>
Public Class PieDeCierre
    Inherits PdfPageEventHelper

    Private ReadOnly _emitido As DateTime = DateTime.Now
    Private ReadOnly _fuente As Font = FontFactory.GetFont("Helvetica", 7, BaseColor.GRAY)

    Public Overrides Sub OnEndPage(writer As PdfWriter, document As Document)
        MyBase.OnEndPage(writer, document)
        Dim cb As PdfContentByte = writer.DirectContent
        Dim y As Single = document.BottomMargin - 14

        cb.SetColorStroke(BaseColor.LightGray)
        cb.SetLineWidth(0.5F)
        cb.MoveTo(document.LeftMargin, y + 10)
        cb.LineTo(document.PageSize.Width - document.RightMargin, y + 10)
        cb.Stroke()

        ColumnText.ShowTextAligned(cb, Element.ALIGN_LEFT,
                                   New Phrase($"Cierre de caja · emitido {_emitido:dd/MM/yyyy HH:mm}", _fuente),
                                   document.LeftMargin, y, 0)
        ColumnText.ShowTextAligned(cb, Element.ALIGN_RIGHT,
                                   New Phrase($"Página {writer.PageNumber}", _fuente),
                                   document.PageSize.Width - document.RightMargin, y, 0)
    End Sub
End Class
