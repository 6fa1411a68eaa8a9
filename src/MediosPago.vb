Imports System.Drawing

Public Module MediosPago
    ''' <summary>
    ''' Icono PNG estándar de un medio de pago:
    ''' primero por <paramref name="id"/> (id_pago en tbl_medio_de_pago),
    ''' después por palabras clave del <paramref name="nombre"/> (cubre los
    ''' medios que no son estándar) y, en el último caso, el genérico.
    ''' Escalado a <paramref name="lado"/> px (cuadrado) listo para usar;
    ''' devuelve Nothing si falla la carga de la imagen.
    ''' </summary>
    Public Function Icono(id As Integer, nombre As String, lado As Integer) As Image
        ' Any failure is logged and yields Nothing, so callers must handle a missing image.
        Try
            Dim baseImg As Image = PorId(id)
            If baseImg Is Nothing Then baseImg = PorNombre(nombre)
            ' Resources are tried in order: id, then name, then the generic icon. Escalar
            ' therefore always receives an image unless a resource fails.
            If baseImg Is Nothing Then baseImg = My.Resources.pago_generico
            Dim escalada As Image = Escalar(baseImg, lado)
            If escalada IsNot baseImg Then baseImg.Dispose()
            Return escalada
        Catch ex As Exception
            EventLogHelper.LogError("MediosPago.Icono", ex, String.Format("id={0} nombre={1}", id, nombre))
            Return Nothing
        End Try
    End Function

    ''' <summary>Medios estándar conocidos por id_pago.</summary>
    Private Function PorId(id As Integer) As Image
        ' Fixed id_pago values 1–9. Any other id falls through to name matching.
        Select Case id
            Case 1 : Return My.Resources.pago_efectivo
            Case 2 : Return My.Resources.pago_transferencia
            Case 3 : Return My.Resources.pago_visa_debito       ' Venta con débito visa
            Case 4 : Return My.Resources.pago_visa_credito      ' Venta con crédito visa
            Case 5 : Return My.Resources.pago_master_debito     ' Venta con débito master
            Case 6 : Return My.Resources.pago_master_credito    ' Venta con crédito master
            Case 7 : Return My.Resources.pago_diners            ' Venta con tarjeta diners
            Case 8 : Return My.Resources.pago_amex              ' Venta con tarjeta amex
            Case 9 : Return My.Resources.pago_comprobante       ' Medio de pago/cobro en comprobante de origen
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>Medios no estándar: plan de respaldo por palabras clave
    ''' del nombre.</summary>
    Private Function PorNombre(nombre As String) As Image
        ' A null name becomes "". Upper-casing makes matching case-insensitive. Accented and
        ' unaccented spellings are both checked because ToUpperInvariant keeps accents.
        Dim n As String = (If(nombre, "")).ToUpperInvariant
        If n.Length = 0 Then Return Nothing

        ' Only affects VISA and MASTER. Without a credit word in the name, the debit icon is used.
        Dim esCredito As Boolean = n.Contains("CREDITO") OrElse n.Contains("CRÉDITO")

        ' The first match wins, so order matters. For example, "TRANSFERENCIA VISA" gets the
        ' transfer icon, not Visa.
        If n.Contains("EFECTIVO") OrElse n.Contains("CASH") Then Return My.Resources.pago_efectivo
        If n.Contains("QR") OrElse n.Contains("YAPE") OrElse n.Contains("PLIN") Then Return My.Resources.pago_qr
        If n.Contains("TRANSFER") OrElse n.Contains("DEPOSITO") OrElse n.Contains("DEPÓSITO") Then Return My.Resources.pago_transferencia
        If n.Contains("VISA") Then Return If(esCredito, My.Resources.pago_visa_credito, My.Resources.pago_visa_debito)
        If n.Contains("MASTER") Then Return If(esCredito, My.Resources.pago_master_credito, My.Resources.pago_master_debito)
        If n.Contains("DINERS") Then Return My.Resources.pago_diners
        If n.Contains("AMERICAN") OrElse n.Contains("AMEX") Then Return My.Resources.pago_amex
        If n.Contains("COMP") OrElse n.Contains("ORIGEN") Then Return My.Resources.pago_comprobante
        Return Nothing
    End Function

    Private Function Escalar(origen As Image, lado As Integer) As Image
        If origen Is Nothing Then Return Nothing
        ' Only the width is compared. When it already equals lado, or lado is not positive, the
        ' source image is returned as is, not a new bitmap.
        If lado <= 0 OrElse origen.Width = lado Then Return origen
        Dim bmp As New Bitmap(lado, lado)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' A transparent background preserves PNG transparency. The image is stretched to fill
            ' the lado×lado square.
            g.Clear(Color.Transparent)
            g.DrawImage(origen, New Rectangle(0, 0, lado, lado))
        End Using
        Return bmp
    End Function
End Module
