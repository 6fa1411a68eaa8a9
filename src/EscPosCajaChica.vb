Imports System.Collections.Generic
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Ticket ESC/POS de liquidación de caja chica. Se arma con
''' los datos de la caja y el detalle de documentos (usa RawPrinterHelper).
''' </summary>
Public Class EscPosCajaChica

    Private ReadOnly printerName As String
    Private ReadOnly buffer As New List(Of Byte)
    Private ReadOnly rawPrinter As New RawPrinterHelper

    Private Const ESC As Byte = 27
    Private Const GS As Byte = 29
    Private Const LF As Byte = 10

    Private ReadOnly charsPerLine As Integer
    Private ReadOnly puntosPapel As Integer

    Public Sub New(printerName As String, Optional columnas As Integer = 42)
        Me.printerName = printerName
        ' A column count below 24 falls back to 42, so any value under 24 (including zero or a
        ' negative) prints as 42 columns.
        Dim cols As Integer = If(columnas < 24, 42, columnas)
        ' Up to 34 columns, the logo is scaled against a paper width of 384 dots. From 35 columns
        ' up, it uses 576 dots.
        Me.puntosPapel = If(cols <= 34, 384, 576)
        ' The width used for all layout is the given columns times 4/3, rounded by CInt. For
        ' example, 42 gives 56 and 32 gives 43.
        Me.charsPerLine = CInt(cols * 4 / 3)
    End Sub

    ''' <summary>Imprime la liquidación de una caja chica y corta el papel.</summary>
    Public Sub ImprimirLiquidacion(idCaja As Integer, Optional copias As Integer = 1)
        ' ---- Datos de la empresa ----
        Dim razonSocial As String = ""
        Dim rucStr As String = ""
        Dim dirLinea1 As String = ""
        Dim email As String = ""
        Dim telefono As String = ""
        ' The company row is used only when the table holds exactly one row. Otherwise the header
        ' fields stay empty strings. Columns are read by position: 0 is the tax id, 1 the name, 2
        ' and 3 the address, 4 the phone and 6 the email.
        Dim ds As DataSet = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")
        If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count = 1 Then
            razonSocial = ds.Tables(0).Rows(0).Item(1).ToString()
            rucStr = "R.U.C. " & ds.Tables(0).Rows(0).Item(0).ToString()
            dirLinea1 = ds.Tables(0).Rows(0).Item(2).ToString() & " " & ds.Tables(0).Rows(0).Item(3).ToString()
            telefono = ds.Tables(0).Rows(0).Item(4).ToString()
            email = ds.Tables(0).Rows(0).Item(6).ToString()
        End If
        If ds IsNot Nothing Then ds.Dispose()

        ' ---- Datos de la caja ----
        Dim fecha As Date = Now.Date
        Dim gestor As String = ""
        Dim motivo As String = ""
        Dim entregado As Decimal = 0
        Dim gastado As Decimal = 0
        Dim saldo As Decimal = 0
        Dim monedaNom As String = "SOLES"
        Dim monedaSim As String = "S/"
        ' The query must return exactly one row for the given id. Anything else stops the print
        ' with an exception before any byte is built.
        Dim ds2 As DataSet = BDTools.CargaDS("SELECT Fecha, id_moneda, Gestor, Motivo, MontoEntregado, MontoGastado, SaldoaDevolver FROM tbl_cajachicah WHERE id=" & idCaja)
        If ds2 Is Nothing OrElse ds2.Tables(0).Rows.Count <> 1 Then
            Throw New Exception("No se encontró la caja chica #" & idCaja)
        End If
        Dim rw As DataRow = ds2.Tables(0).Rows(0)
        ' Null database fields keep their defaults: today's date for the date and zero for the
        ' three amounts.
        If Not IsDBNull(rw("Fecha")) Then fecha = Convert.ToDateTime(rw("Fecha"))
        gestor = rw("Gestor").ToString()
        motivo = rw("Motivo").ToString()
        If Not IsDBNull(rw("MontoEntregado")) Then entregado = Convert.ToDecimal(rw("MontoEntregado"))
        If Not IsDBNull(rw("MontoGastado")) Then gastado = Convert.ToDecimal(rw("MontoGastado"))
        If Not IsDBNull(rw("SaldoaDevolver")) Then saldo = Convert.ToDecimal(rw("SaldoaDevolver"))

        ' Moneda de la caja
        Dim ds3 As DataSet = BDTools.CargaDS("SELECT descripcion, simbolo FROM tbl_monedas WHERE id=" & rw("id_moneda"))
        ' If the currency lookup fails or is ambiguous, the ticket keeps SOLES and S/.
        If ds3 IsNot Nothing AndAlso ds3.Tables(0).Rows.Count = 1 Then
            monedaNom = ds3.Tables(0).Rows(0).Item(0).ToString()
            monedaSim = ds3.Tables(0).Rows(0).Item(1).ToString()
        End If
        If ds3 IsNot Nothing Then ds3.Dispose()
        ds2.Dispose()

        ' ---- Armar ticket ----
        Dim numero As String = idCaja.ToString().PadLeft(4, "0"c)
        ' The buffer holds one whole ticket from Init to Cut. It is cleared here because the same
        ' instance can print several liquidations.
        buffer.Clear()
        Init()
        ' Logo del emisor (si existe el archivo)
        Try
            ' An empty configured path falls back to Logos\logog.png under the application folder.
            Dim logoPath As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logog.png", Declaraciones.LogoEmpresaPath)
            If IO.File.Exists(logoPath) Then
                ' The logo is scaled to 58% of the paper dots: 576 gives 334 and 384 gives 223.
                ' Any exception in this block is swallowed, so the ticket still prints without a
                ' logo.
                Dim bytesLogo As Byte() = Eprint.RasterLogoBytes(Eprint.RutaLogoRecortada(logoPath), CInt(puntosPapel * 0.58))
                If bytesLogo IsNot Nothing AndAlso bytesLogo.Length > 0 Then
                    Center()
                    buffer.AddRange(bytesLogo)
                    Feed()
                End If
            End If
        Catch
        End Try
        Center()
        BoldDouble()
        AddLine(razonSocial)
        Normal()
        If telefono.Trim().Length > 0 Then AddLine(telefono)
        AddLine(rucStr)
        ' The address is split on CRLF with empty pieces dropped, and each piece becomes its own
        ' centred line.
        For Each dirLinea As String In dirLinea1.Split(New String() {Chr(13) & Chr(10), vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            AddLine(dirLinea.Trim())
        Next
        If email.Trim().Length > 0 Then AddLine(email)
        Feed()
        Separator()
        Bold()
        AddLine("LIQUIDACION DE CAJA CHICA")
        Normal()
        BoldDouble()
        AddLine("N " & numero)
        Normal()
        Separator()
        Left()
        AddLine("FECHA : " & fecha.ToString("dd/MM/yyyy"))
        AddLine("MONEDA: " & monedaNom.ToUpper())
        AddLine("GESTOR: " & gestor.ToUpper())
        ' The motive can be long, so it is wrapped on word boundaries to the line width instead of
        ' being cut.
        For Each lin As String In Wrap("MOTIVO: " & motivo.ToUpper(), charsPerLine)
            AddLine(lin)
        Next
        Separator()

        ' Resumen financiero:  ENTREGADO / GASTADO / SALDO
        AddLine(DosColumnas("ENTREGADO " & monedaSim, Format(entregado, "#,##0.00")))
        AddLine(DosColumnas("GASTADO " & monedaSim, Format(gastado, "#,##0.00")))
        AddLine(DosColumnas("SALDO " & monedaSim, Format(saldo, "#,##0.00")))
        Separator()

        ' Entregas a caja chica (asignaciones): de dónde salió el dinero
        Try
            ' Any failure, either while preparing the assignments table or while querying it,
            ' skips this whole section without affecting the rest of the ticket.
            CajaChicaOrigen.AsegurarEsquemaAsignaciones()
            ' When the entry has no linked cash box, detalle is the plain type. Otherwise the SQL
            ' appends the series of the linked box.
            Dim dsAsig As DataSet = BDTools.CargaDS("SELECT monto, CASE WHEN id_cajah IS NULL THEN tipo   ELSE CONCAT(tipo,' (caja nro ',caja_serie,')') END AS detalle FROM tbl_cajachica_asignaciones WHERE id_caja=" & idCaja & " ORDER BY id")
            If dsAsig IsNot Nothing AndAlso dsAsig.Tables(0).Rows.Count > 0 Then
                Bold()
                AddLine("ENTREGAS A CAJA CHICA")
                Normal()
                ' Las entregas cortas van de dos en dos por fila (media columna cada una);
                ' las que no caben en media columna ocupan la fila completa.
                Dim anchoMedio As Integer = (charsPerLine - 1) \ 2
                Dim pendiente As String = Nothing
                For Each rwAsig As Object In dsAsig.Tables(0).Rows
                    Dim montoAsig As Decimal = If(IsDBNull(rwAsig("monto")), 0D, Convert.ToDecimal(rwAsig("monto")))
                    Dim conceptoAsig As String = Convert.ToString(rwAsig("detalle"))
                    Dim montoAsigStr As String = Format(montoAsig, "#,##0.00")
                    ' An entry fits a half cell when concept, amount and one space fit. For
                    ' example, an 8-character concept with 1,500.00 needs 17 of 27.
                    If Not (conceptoAsig.Length + montoAsigStr.Length + 1 > anchoMedio) Then
                        Dim celda As String = DosColAncho(conceptoAsig, montoAsigStr, anchoMedio)
                        ' pendiente holds a left half that is waiting for its partner. A
                        ' full-width entry first flushes it on its own line, so the printed order
                        ' matches the query order.
                        If pendiente Is Nothing Then
                            pendiente = celda
                        Else
                            AddLine(pendiente & " " & celda)
                            pendiente = Nothing
                        End If
                    Else
                        If pendiente IsNot Nothing Then
                            AddLine(pendiente.TrimEnd())
                            pendiente = Nothing
                        End If
                        AddLine(DosColumnas(conceptoAsig, montoAsigStr))
                    End If
                Next
                ' With an odd number of short entries, the last one is printed alone, trimmed.
                If pendiente IsNot Nothing Then AddLine(pendiente.TrimEnd())
                Separator()
            End If
            If dsAsig IsNot Nothing Then dsAsig.Dispose()
        Catch
            ' si la tabla aún no existe, se omite la sección
        End Try

        ' Detalle de documentos:
        ' documento + proveedor + descripción a la izquierda, monto a la derecha
        Bold()
        AddLine(DosColumnas("DOCUMENTO", "MONTO"))
        Normal()
        Separator()
        ' validado comes back from the SQL comparison as 1 or 0. The ordering puts documents with
        ' tipdoc '00' first, because the false comparison sorts before true, and then orders by
        ' seq.
        Dim sqlPoint As String = "SELECT d.documento, d.proveedor, d.monto, d.descripcion, " & _
                   "       (d.estado_sunat IN ('1','3')) AS validado " & _
                   "FROM tbl_cajachicad d WHERE d.id=" & idCaja & " " & _
                   "ORDER BY (d.tipdoc <> '00'), d.seq"
        Dim dsDoc As DataSet = BDTools.CargaDS(sqlPoint)
        ' TOTAL is the sum of the detail amounts printed below, not the stored spent amount shown
        ' in the summary, so the two can differ.
        Dim totalDocs As Decimal = 0
        If dsDoc IsNot Nothing AndAlso dsDoc.Tables(0).Rows.Count > 0 Then
            For Each rwDoc As Object In dsDoc.Tables(0).Rows
                Dim montoDoc As Decimal = If(IsDBNull(rwDoc("monto")), 0D, Convert.ToDecimal(rwDoc("monto")))
                totalDocs += montoDoc
                ' Marca “*” para documentos que ya pasaron SUNAT + documento + proveedor
                Dim izq As String = If(Not IsDBNull(rwDoc("validado")) AndAlso Convert.ToInt32(rwDoc("validado")) = 1, "* ", "") & rwDoc("documento").ToString().Trim()
                Dim proveedorDoc As String = rwDoc("proveedor").ToString().Trim()
                Dim descripDoc As String = rwDoc("descripcion").ToString().Trim()
                Dim izq2 As String = izq
                If proveedorDoc.Length > 0 Then izq2 &= "  " & proveedorDoc
                If descripDoc.Length > 0 Then izq2 &= " · " & descripDoc
                ' FilaDetalle keeps the amount on the first row and moves any overflow of the text
                ' to indented rows below.
                FilaDetalle(izq2, Format(montoDoc, "#,##0.00"))
            Next
        Else
            AddLine("Sin documentos de detalle.")
        End If
        If dsDoc IsNot Nothing Then dsDoc.Dispose()
        Separator()
        Bold()
        AddLine(DosColumnas("TOTAL " & monedaSim, Format(totalDocs, "#,##0.00")))
        Normal()

        Feed()
        Center()
        AddLine("Rendido por: " & gestor.ToUpper())
        AddLine(Now.ToString("dd/MM/yyyy HH:mm"))
        Feed()
        Feed()
        Cut()

        ' At least one copy is always sent, even for zero or negative values. Each copy repeats
        ' the same bytes, including its own cut. A failed send throws and stops the remaining
        ' copies.
        For i As Integer = 1 To Math.Max(1, copias)
            EnviarBuffer()
        Next
    End Sub

    '=== Rutinas ESC/POS ===

    Private Sub Init()
        ' ESC/POS + Code Page 858 (acentos en español).
        buffer.AddRange(New Byte() {ESC, &H40})
        buffer.AddRange(New Byte() {28, &H2E})
        buffer.AddRange(New Byte() {ESC, &H74, &H13}) ' CP858
        buffer.AddRange(New Byte() {ESC, &H21, &H1})  ' Fuente B normal
    End Sub

    Private Sub Center()
        buffer.AddRange(New Byte() {ESC, &H61, &H1})
    End Sub
    Private Sub Left()
        buffer.AddRange(New Byte() {ESC, &H61, &H0})
    End Sub
    ' Negrita sobre Fuente B tamaño normal.
    Private Sub Bold()
        ' The same font bit as Normal is kept alongside bold, so bold lines keep the narrow font
        ' the width is computed for.
        buffer.AddRange(New Byte() {ESC, &H21, &H9})
    End Sub
    ' Doble alto + doble ancho (para títulos cortos)
    Private Sub BoldDouble()
        buffer.AddRange(New Byte() {ESC, &H21, &H30})
    End Sub
    Private Sub Normal()
        buffer.AddRange(New Byte() {ESC, &H21, &H1})
    End Sub
    Private Sub Feed()
        buffer.Add(LF)
    End Sub
    Private Sub Cut()
        buffer.AddRange(New Byte() {GS, &H56, &H41, &H10})
    End Sub
    Private Sub Separator()
        ' The separator always spans the full computed width, so it adapts to the column count.
        Me.AddLine(New String("-"c, charsPerLine))
    End Sub
    Private Sub AddLine(text As String)
        ' A null text prints as an empty line. Characters outside code page 858 are handled by the
        ' encoder's default replacement.
        Me.buffer.AddRange(GetBytes(If(text, "")))
        Me.buffer.Add(LF)
    End Sub

    Private Function DosColumnas(izq As String, der As String) As String
        Return DosColAncho(izq, der, charsPerLine)
    End Function

    ''' <summary>Como DosColumnas pero con un ancho arbitrario (sirve para media columna).</summary>
    Private Function DosColAncho(izq As String, der As String, ancho As Integer) As String
        izq = If(izq, "")
        der = If(der, "")
        ' The left text is cut to leave at least one space before the right text. With width 56
        ' and 1,234.56, the left keeps 47 characters and one space remains.
        Dim anchoIzq As Integer = ancho - der.Length
        If izq.Length > anchoIzq - 1 AndAlso anchoIzq - 1 > 0 Then izq = izq.Substring(0, anchoIzq - 1)
        Dim sp As Integer = ancho - izq.Length - der.Length
        ' When the right text alone fills the width, the left is not cut and one space is still
        ' forced, so the line runs past the width.
        If sp < 1 Then sp = 1
        Return izq & New String(" "c, sp) & der
    End Function

    ''' <summary>
    ''' Imprime el detalle de un documento adaptado al ancho del papel:
    ''' en la primera fila el concepto va recortado y el monto a la derecha;
    ''' el resto del texto va en la(s) fila(s) siguiente(s), con sangría.
    ''' </summary>
    Private Sub FilaDetalle(izq As String, der As String)
        izq = If(izq, "").Trim()
        der = If(der, "")
        Const MIN_CORTE As Integer = 8 ' no cortar si sobra muy poco espacio a la izquierda
        ' Here, 56 columns with an 8-character amount leave 47 for the text. The floor of 8 keeps
        ' very narrow layouts usable.
        Dim anchoIzq As Integer = charsPerLine - der.Length - 1
        If anchoIzq < 8 Then anchoIzq = 8
        If izq.Length <= anchoIzq Then
            AddLine(DosColumnas(izq, der))
        Else
            ' The search looks for the last space at or before the limit. If none is found, or it
            ' falls before position 8, the text is cut hard at the limit instead.
            Dim idxCorte As Integer = izq.LastIndexOf(" "c, Math.Min(anchoIzq, izq.Length - 1))
            If idxCorte < MIN_CORTE Then idxCorte = anchoIzq
            Dim cabecera As String = izq.Substring(0, idxCorte).TrimEnd()
            Dim resto As String = izq.Substring(idxCorte).TrimStart()
            AddLine(DosColumnas(cabecera, der))
            ' The rest wraps two characters narrower, so the two-space indent keeps each row
            ' within the width.
            For Each lin As String In Wrap(resto, charsPerLine - 2)
                AddLine("  " & lin)
            Next
        End If
    End Sub

    ''' <summary>Divide un texto en líneas sin cortar palabras, salvo las más largas que el ancho.</summary>
    Private Function Wrap(texto As String, ancho As Integer) As List(Of String)
        Dim lineas As New List(Of String)
        texto = If(texto, "").Trim()
        If texto.Length = 0 Then Return lineas
        Dim actual As String = ""
        For Each palabra As String In texto.Split(" "c)
            ' A word that would overflow closes the current line first. Repeated spaces yield
            ' empty words that Trim absorbs.
            If (actual & " " & palabra).Trim().Length > ancho Then
                If actual.Length > 0 Then lineas.Add(actual)
                ' Words longer than the width are chopped. With width 10, ABCDEFGHIJKLMN becomes
                ' ABCDEFGHIJ, and KLMN starts the next line.
                Do While palabra.Length > ancho
                    lineas.Add(palabra.Substring(0, ancho))
                    palabra = palabra.Substring(ancho)
                Loop
                actual = palabra
            Else
                actual = (actual & " " & palabra).Trim()
            End If
        Next
        If actual.Length > 0 Then lineas.Add(actual)
        Return lineas
    End Function

    Private Function GetBytes(text As String) As Byte()
        Return Encoding.GetEncoding(858).GetBytes(text)
    End Function

    Private Sub EnviarBuffer()
        Dim bytes() As Byte = buffer.ToArray()
        Dim len As Integer = bytes.Length
        ' The bytes are copied to unmanaged memory for the raw send. Finally frees that memory
        ' even when the send throws.
        Dim ptr As IntPtr = Marshal.AllocCoTaskMem(len)
        Try
            Marshal.Copy(bytes, 0, ptr, len)
            Dim ok As Boolean = rawPrinter.SendBytesToPrinter(printerName, ptr, len)
            If Not ok Then Throw New Exception("No se pudo enviar el ticket a la impresora '" & printerName & "'.")
        Finally
            Marshal.FreeCoTaskMem(ptr)
        End Try
    End Sub


End Class
