''' <summary>
''' Shows six text values in six rich text boxes, drawing each line that has a colon as a bold label
''' and a plain value. CargarDetalle pairs each value with its box, and AplicarFormato clears that
''' box and rebuilds it line by line.
''' </summary>
Public Class DetalleMonitorSunat

    ''' <summary>
    ''' Each call replaces everything in all six boxes, and a Nothing argument throws at the Split
    ''' in AplicarFormato.
    ''' </summary>
    Public Sub CargarDetalle(documento As String, cliente As String, estado As String, notificaciones As String, baja As String, tiempos As String)
        AplicarFormato(TxtDocumento, documento)
        AplicarFormato(TxtCliente, cliente)
        AplicarFormato(TxtEstado, estado)
        AplicarFormato(TxtNotificaciones, notificaciones)
        AplicarFormato(TxtBaja, baja)
        AplicarFormato(TxtTiempos, tiempos)
    End Sub

    Private Sub AplicarFormato(caja As RichTextBox, texto As String)
        caja.Clear()

        Dim lineas As String() = texto.Split({Environment.NewLine}, StringSplitOptions.None)
        Dim fuenteNegrita As New System.Drawing.Font(caja.Font, System.Drawing.FontStyle.Bold)
        Dim fuenteNormal As New System.Drawing.Font(caja.Font, System.Drawing.FontStyle.Regular)
        ' The box keeps drawing its text with these fonts (Mono holds them in the text), so they
        ' are released with the box.
        AddHandler caja.Disposed, Sub(s, e)
                                      fuenteNegrita.Dispose()
                                      fuenteNormal.Dispose()
                                  End Sub

        For Each linea As String In lineas
            If linea.Contains(":") Then
                ' A limit of two keeps later colons in the value, so "Hora: 10:30" gives a bold
                ' "Hora: " and a plain "10:30".
                Dim partes As String() = linea.Split(New Char() {":"c}, 2)

                caja.SelectionFont = fuenteNegrita
                caja.AppendText(partes(0).Trim() & ": ")

                caja.SelectionFont = fuenteNormal
                caja.AppendText(partes(1).Trim())
            Else
                caja.SelectionFont = fuenteNormal
                caja.AppendText(linea)
            End If

            ' Every line, the last included, gets a trailing newline, so the box ends with an
            ' empty line.
            caja.AppendText(Environment.NewLine)
        Next

        ' AppendText leaves the caret at the end, so moving it back shows the text from the top.
        caja.SelectionStart = 0
        caja.ScrollToCaret()
    End Sub

End Class
