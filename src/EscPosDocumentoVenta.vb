' Prints a sale receipt on a raw printer from the rows of vw_detallepedido. Imprimir loads the
' detail rows, company data, branch lines, payments on account, the table and requester taken from
' referencia, and the waiter name. For each copy it clears the instance buffer, lets Armar write
' the receipt, and sends it with EnviarBuffer. Armar writes straight into the buffer, mixing
' control byte arrays (Ctl), code page 858 text (T) and line feeds (NL). PT and PC are the normal
' line writers, PBig prints one line in a larger style, and ItemLinea, LineaEnvuelta and FilaTotal
' lay out the columns. Col, Dec and Bool turn missing columns and nulls into empty, zero and
' false.
Imports System.Globalization
Imports System.Text
Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Runtime.InteropServices

Public Class EscPosDocumentoVenta

    Private Shared ReadOnly cReset As Byte() = {27, 64}
    Private Shared ReadOnly cLang As Byte() = {27, 116, 2}
    Private Shared ReadOnly cCompr As Byte() = {27, 33, 5}

    Private Shared ReadOnly cBigOn As Byte() = {27, 33, 8}
    Private Shared ReadOnly cCenter As Byte() = {27, 97, 49}
    Private Shared ReadOnly cLeft As Byte() = {27, 97, 0}
    Private Shared ReadOnly cNlqOn As Byte() = {27, 120, 1}
    Private Shared ReadOnly cNlqOff As Byte() = {27, 120, 0}

    ''' <summary>
    ''' Width of the dash separator lines; the item row (6 + 2 + 40 + 14 = 62 chars) fits inside it.
    ''' </summary>
    Private Const CARACTERES As Integer = 63
    Private Const ESC As Byte = &H1B
    Private Const GS As Byte = &H1D
    Private Const LF As Byte = &HA

    Private Const COL_CANT As Integer = 6
    Private Const COL_DESC As Integer = 8
    ''' <summary>
    ''' Width of the description column. Longer text is cut on the first item line and wrapped in
    ''' 40-char pieces on the following lines.
    ''' </summary>
    Private Const ANCHO_DESC As Integer = 40
    Private Const COL_IMPORTE As Integer = 14 ' print layout
    Private ReadOnly buffer As New List(Of Byte)
    Private ReadOnly printerName As String
    Private ReadOnly _cs As String
    Private ReadOnly rawPrinter As New RawPrinterHelper()

    Public Sub New(printerName As String, cs As String)
        Me.printerName = printerName
        _cs = cs
    End Sub

    ''' <summary>
    ''' Returns False when the view has no rows for the terminal (serie) and sale (documento).
    ''' Otherwise it prints at least one copy and returns True. referencia has the form
    ''' 'table|requester'.
    ''' </summary>
    Public Function Imprimir(idTerminal As Integer, idVenta As Integer,
                             esPrecuenta As Boolean, referencia As String,
                             copias As Integer) As Boolean

        ' Flag P sorts as 'A', so ordinary lines come before B, R and V rows, and Armar can print
        ' the bonus heading once ahead of them. Within each flag, rows follow SECU_PADRE, then
        ' secuencia.
        Dim dt As DataTable = HubEmpresas.Consultar(_cs,
            "SELECT * FROM vw_detallepedido " &
            "WHERE serie=@t AND documento=@v " &
            "AND flag IN('P','B','R','V') " &
            "ORDER BY CASE WHEN flag='P' THEN 'A' ELSE flag END ASC, SECU_PADRE, secuencia",
            New MySqlParameter("@t", idTerminal),
            New MySqlParameter("@v", idVenta))

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return False

        ' The header fields (Serie, Documento, Moneda, Cliente, totals) are read from the first
        ' detail row.
        Dim cab As DataRow = dt.Rows(0)

        Dim dtE As DataTable = HubEmpresas.Consultar(_cs, "SELECT id, IFNULL(Nombre,'') Nombre, IFNULL(Direccion,'') Direccion, IFNULL(Dir2,'') Dir2, IFNULL(NomComercial,'') NomComercial, IFNULL(Telefonos,'') Telefonos, IFNULL(Agradecer,0) Agradecer, IFNULL(Agradecimiento,'') Agradecimiento, IFNULL(Condicionar,0) Condicionar, IFNULL(Condiciones,'') Condiciones, IFNULL(Sugerir,0) Sugerir, IFNULL(Sugerencias,'') Sugerencias FROM tbl_empresa LIMIT 1")
        ' With no company row this is Nothing, and Armar skips the company header and the footer
        ' messages.
        Dim e As DataRow = If(dtE IsNot Nothing AndAlso dtE.Rows.Count > 0, dtE.Rows(0), Nothing)

        ' Only a terminal whose tipdoc is 'PD' contributes. Armar prints the three '|'-separated
        ' parts as separate lines.
        Dim sucursal As String = Convert.ToString(
            HubEmpresas.Escalar(_cs, "SELECT CONCAT('SUCURSAL : ', IFNULL(DESCRIPCION,''),'|DIRECCION: ',IFNULL(DIRECCION,''),'|TELEFONO : ', IFNULL(telefonos,'')) FROM tbl_terminales WHERE id=@t AND tipdoc='PD' LIMIT 1",
                                New MySqlParameter("@t", idTerminal)))

        Dim anticipo As Decimal = 0D
        ' The inner IFNULL turns 'no payments' into 0, so anticipo stays 0 unless advances exist.
        Decimal.TryParse(
            Convert.ToString(HubEmpresas.Escalar(_cs,
                "SELECT IFNULL((SELECT SUM(Monto) FROM tbl_pagoacuenta WHERE id_terminal=@t AND pedido=@v),0)",
                New MySqlParameter("@t", idTerminal),
                New MySqlParameter("@v", idVenta))),
            anticipo)

        Dim mesa As String = ""
        Dim impresoPor As String = ""
        If Not String.IsNullOrEmpty(referencia) Then
            ' Splits into at most two parts. 'Mesa 4|caja1' gives table 'Mesa 4' and requester
            ' 'caja1'. Without '|' the whole text is the table, and any further '|' stays in the
            ' requester.
            Dim parts = referencia.Split({"|"c}, 2)
            mesa = parts(0).Trim()
            If parts.Length > 1 Then impresoPor = parts(1).Trim()
        End If
        ' Same fallback chain as the order ticket: the user's name, then the vendor's name, then
        ' id_vendedor unless '0', otherwise empty.
        Dim mozoVenta As String = Convert.ToString(
            HubEmpresas.Escalar(_cs,
                "SELECT COALESCE(" &
                "NULLIF(TRIM(u.Nombres),''), " &
                "NULLIF(TRIM(ve.Nombres),''), " &
                "NULLIF(p.id_vendedor,'0'), '') " &
                "FROM tbl_pedidoh p " &
                "LEFT JOIN tbl_usuarios  u  ON u.id  COLLATE utf8mb4_uca1400_ai_ci = p.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
                "LEFT JOIN tbl_vendedores ve ON ve.id COLLATE utf8mb4_uca1400_ai_ci = p.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
                "WHERE p.id_terminal=@t AND p.id_venta=@v LIMIT 1",
                New MySqlParameter("@t", idTerminal),
                New MySqlParameter("@v", idVenta)))

        ' Zero or fewer copies print once. The buffer is rebuilt for each copy, so the logo,
        ' configuration and QR work in Armar repeats for every copy.
        Dim q = If(copias > 0, copias, 1)
        For i = 1 To q
            buffer.Clear()
            Armar(dt, cab, e, sucursal, anticipo, mesa, mozoVenta, impresoPor)
            EnviarBuffer()
        Next

        Return True
    End Function

    Private Sub Armar(dt As DataTable, cab As DataRow, e As DataRow,
                      sucursal As String,
                      anticipo As Decimal,
                      mesa As String, mozo As String, solicitante As String)

        Ctl(cReset)
        Ctl(cLang)
        Ctl(cCompr)

        ' Uses the configured logo path when set, otherwise Logos\logog.png under the application
        ' folder. The logo goes in only when the file exists and the conversion returns bytes.
        Dim logoPath As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logog.png", Declaraciones.LogoEmpresaPath)
        If File.Exists(logoPath) Then
            Dim logoBytes() As Byte = Eprint.RasterLogoBytes(Eprint.RutaLogoRecortada(logoPath), 334)
            If logoBytes IsNot Nothing AndAlso logoBytes.Length > 0 Then
                Ctl(cCenter)
                Ctl(logoBytes)
                NL()
                Ctl(cLeft)
            End If
        End If

        Dim moneda As String = Col(cab, "Moneda")
        ' Any currency other than SOLES, including an empty one, is labelled USD.
        Dim s = If(moneda.ToUpper() = "SOLES", "S/.", "USD")

        If e IsNot Nothing Then
            PBig(True, Col(e, "Nombre"))
            PC("RUC:" & Col(e, "id"))
            PBig(True, Col(e, "NomComercial"))
            PC(Col(e, "Direccion"))
            PC(Col(e, "Dir2"))
            PC(Col(e, "Telefonos"))
        End If

        Dim NroSerie As String
        Ctl(cNlqOn)

        If Not String.IsNullOrWhiteSpace(sucursal) Then
            Dim lineas As String() = sucursal.Split("|"c)
            ' The indent is computed once from the length of the whole joined string, not per
            ' line, so every branch line gets the same left margin.
            Dim spc As String = New String(" "c, EspaciosLoc(sucursal.Length))
            For Each linea As String In lineas
                PT(spc & linea)
            Next
        End If

        ' Cabecera del documento
        NroSerie = "ORDEN " & Col(cab, "Serie").PadLeft(3, "0"c) & "-" & Col(cab, "Documento").PadLeft(7, "0"c)
        ' Serie is zero-padded to 3 and Documento to 7, so 5 and 123 give 'ORDEN 005-0000123';
        ' longer values are not cut.
        PT(New String("-"c, CARACTERES))
        PBig(True, NroSerie)
        PT(New String("-"c, CARACTERES))

        Ctl(cNlqOff)

        ' The view's Fecha is the date alone; FechaHora also carries the time that is printed.
        Dim fecha As Date
        ' A missing or unparseable FechaHora prints the current time instead.
        If Not DateTime.TryParse(Col(cab, "FechaHora"), fecha) Then fecha = Now

        PT("FECHA: " & fecha.ToString("dd/MM/yyyy HH:mm"))
        PT("MONEDA: " & moneda.ToUpper())
        PBig(False, "CLIENTE: " & Col(cab, "ruc") & "-" & Col(cab, "Cliente"))
        If Not String.IsNullOrWhiteSpace(mesa) Then
            PBig(False, mesa.ToUpper())
        End If
        If Not String.IsNullOrWhiteSpace(mozo) Then
            PT("MOZO: " & mozo)
        End If
        ' The requester is printed only when it differs from the waiter, ignoring case, so the
        ' same name does not appear twice.
        If Not String.IsNullOrWhiteSpace(solicitante) AndAlso
           Not String.Equals(solicitante, mozo, StringComparison.OrdinalIgnoreCase) Then
            PT("IMPRESO POR: " & solicitante)
        End If
        PT(New String("-"c, CARACTERES))

        Ctl(cBigOn)
        T("CANT.")
        Ctl(cCompr)

        Ctl(cBigOn)
        ' 'DESCRIPCION' (11 chars) and 'IMPORTE' (7 chars) are each padded to 20, which gives them
        ' 9 and 13 leading spaces.
        T("DESCRIPCION".PadLeft(20, " "c))
        Ctl(cCompr)

        Ctl(cBigOn)
        T("IMPORTE".PadLeft(20, " "c))
        Ctl(cCompr)

        NL()

        PT(New String("-"c, CARACTERES))

        Dim tituloBon As Boolean = False

        For Each r As DataRow In dt.Rows

            Dim flagStr As String = Col(r, "flag")
            ' tituloBon makes the heading appear only once, just before the first row flagged B, R
            ' or V.
            If (flagStr = "B" OrElse flagStr = "R" OrElse flagStr = "V") AndAlso Not tituloBon Then
                PBig(True, "BONIFICACION - TRANSFERENCIA GRATUITA")
                tituloBon = True
            End If

            Dim cant As Decimal = Dec(r, "cantidad")
            Dim desc As Decimal = Dec(r, "Descuentod")
            ' Example: Importe 90 with Descuentod 10 prints the line at 100.00, followed by a
            ' '-10.00' discount line.
            Dim bruto As Decimal = Dec(r, "Importe") + desc ' Importe ya tiene descuento

            ItemLinea(cant, Col(r, "descripcion"), Col(r, "observaciones"), bruto, desc, Dec(r, "porc_descuento"))
        Next

        PT(New String("-"c, CARACTERES))

        FilaTotal("IMPORTE  ", s, Dec(cab, "Venta"))
        FilaTotal("DSCTO  ", s, Dec(cab, "Descuentos"))
        FilaTotal("OP. GRAVADA  ", s, Dec(cab, "Subtotal"))
        FilaTotal("IGV  ", s, Dec(cab, "Impuestos"))
        FilaTotal("TOTAL  ", s, Dec(cab, "Venta"))

        ' The advance block appears only when payments exist. SALDO is Venta minus the advance and
        ' can be negative.
        If anticipo > 0 Then
            Dim totalFact = Dec(cab, "Venta")
            PT(New String("-"c, CARACTERES))
            FilaTotal("ANTICIPO  ", s, anticipo)
            FilaTotal("SALDO  ", s, totalFact - anticipo)
        End If

        If e IsNot Nothing Then
            ' Each flag is independent: thanks and suggestions print centered, conditions
            ' left-aligned, and every text except the thanks is upper-cased.
            If Bool(e, "Agradecer") Then PC(Col(e, "Agradecimiento"))
            If Bool(e, "Condicionar") Then PT(Col(e, "Condiciones").ToUpper())
            If Bool(e, "Sugerir") Then PC(Col(e, "Sugerencias").ToUpper())

            'QR
            Dim urlQr As String = Eprint.ExtraerPrimeraUrl(
            Col(e, "Condiciones") & " " & Col(e, "Sugerencias") & " " & Col(e, "Agradecimiento"))
            ' A QR is added only when ExtraerPrimeraUrl finds a URL in the conditions, suggestions
            ' or thanks texts.
            If urlQr.Length > 0 Then
                PC("TERMINOS Y CONDICIONES")
                Dim qrBmp() As Byte = Eprint.QrBytes(urlQr, 4, 49)
                If qrBmp IsNot Nothing Then
                    Ctl(cCenter) : Ctl(qrBmp) : NL() : Ctl(cLeft)
                End If
            End If
        End If

        ' Any exception in this promotional block is swallowed, so the receipt still prints; lines
        ' written before the failure stay in the buffer.
        Try
            Dim qrActivo As String = Convert.ToString(
                HubEmpresas.Escalar(_cs,
                                    "SELECT valor FROM tbl_config_apis_externas WHERE clave='ticket_qr_activo' LIMIT 1")).Trim()
            ' The block runs only when ticket_qr_activo is exactly '1' after trimming; a missing
            ' row reads as an empty string.
            If qrActivo = "1" Then
                Dim qrUrl As String = Convert.ToString(
                    HubEmpresas.Escalar(_cs,
                                        "SELECT valor FROM tbl_config_apis_externas WHERE clave='ticket_qr_url' LIMIT 1")).Trim()
                ' An empty ticket_qr_url falls back to a fixed community address.
                If qrUrl.Length = 0 Then qrUrl = "https://club.example/comunidad"

                Dim nordavikApiKey As String = Convert.ToString(
                    HubEmpresas.Escalar(_cs,
                                        "SELECT valor FROM tbl_config_apis_externas WHERE clave='ticket_qr_api' LIMIT 1")).Trim()

                Dim nordavikResumen As String = Convert.ToString(
                    HubEmpresas.Escalar(_cs,
                                        "SELECT valor FROM tbl_config_apis_externas WHERE clave='ticket_qr_resumen' LIMIT 1")).Trim()
                ' An empty summary setting falls back to a fixed default text. The key and the
                ' summary go to ObtenerResumen, and its result is printed only when non-empty.
                If nordavikResumen.Length = 0 Then nordavikResumen = "40% OFF en ropa de cama"

                Dim nordavikListo As String = CampanaNordavik.ObtenerResumen(nordavikApiKey, nordavikResumen)

                PC("UNETE A LA COMUNIDAD NORDAVIK")
                If nordavikListo.Length > 0 Then
                    PC(nordavikListo.ToUpper())
                End If

                Dim qrComunidad() As Byte = Eprint.QrBytes(qrUrl, 6, 49)
                If qrComunidad IsNot Nothing Then
                    Ctl(cCenter) : Ctl(qrComunidad) : NL() : Ctl(cLeft)
                End If
                PC("Escanea este codigo con tu celular")
                PC(CampanaNordavik.DominioDe(qrUrl))
            End If
        Catch
        End Try

        NL()
        NL()

        buffer.AddRange(New Byte() {&H1B, &H64, &H2, &H1B, &H69})
    End Sub

    Private Sub ItemLinea(cant As Decimal, descripcion As String, observaciones As String,
                          importe As Decimal, descuento As Decimal, porc As Decimal)

        ' Quantity, amount and discount go through Num, which gives two decimals with invariant
        ' separators.
        Dim cantTxt As String = Num(cant)
        Dim impTxt As String = Num(importe)
        Dim desTxt As String = Num(descuento)
        Dim porcTxt As String = porc.ToString("0.##",
            System.Globalization.CultureInfo.InvariantCulture)

        ' Windows line breaks are turned into LF so descriptions and notes can be split into
        ' printed lines.
        descripcion = If(descripcion, "").Replace(vbCrLf, vbLf)
        observaciones = If(observaciones, "").Replace(vbCrLf, vbLf)

        Dim lineasDesc As String() = descripcion.Split(CChar(vbLf))
        Dim primera As String = lineasDesc(0)
        Ctl(cLeft)
        ' The first line has the quantity right-aligned in 6, two spaces, the description padded
        ' or cut to exactly 40, and the amount right-aligned in 14. Quantity 2 and amount 35.5
        ' show '2.00' and '35.50' at the column edges.
        PT(cantTxt.PadLeft(COL_CANT) & New String(" "c, 2) &
                Recorta(primera.PadRight(ANCHO_DESC), ANCHO_DESC) &
                impTxt.PadLeft(COL_IMPORTE))

        For i = 1 To lineasDesc.Length - 1
            LineaEnvuelta(lineasDesc(i), "")
        Next

        ' The discount label is cut to 40 chars, and the amount is shown negative under the amount
        ' column.
        If descuento > 0 Then
            Dim etq As String = "Descuento (" & porcTxt & "%)"
            If etq.Length > ANCHO_DESC Then etq = etq.Substring(0, ANCHO_DESC)
            PT(New String(" "c, COL_CANT + 2) &
                    etq.PadRight(ANCHO_DESC) &
                    ("-" & desTxt).PadLeft(COL_IMPORTE))
        End If

        ' Each observation line is wrapped, and the '--> ' prefix repeats on every 40-char piece.
        If observaciones.Trim().Length > 0 Then
            For Each linea As String In observaciones.Split(CChar(vbLf))
                LineaEnvuelta(linea, "--> ")
            Next
        End If

    End Sub
    ''' <summary>
    ''' Blank text prints nothing. Other text is trimmed and split into 40-char pieces, each
    ''' indented 8 spaces plus the prefix, so 95 chars become 40, 40 and 15.
    ''' </summary>
    Private Sub LineaEnvuelta(texto As String, prefijo As String)
        Dim t As String = If(texto, "").Trim()
        If t.Length = 0 Then Return

        While t.Length > 0
            Dim seg As String = t.Substring(0, Math.Min(ANCHO_DESC, t.Length))
            PT(New String(" "c, COL_CANT + 2) & prefijo & seg)
            t = t.Substring(Math.Min(ANCHO_DESC, t.Length))
        End While
    End Sub

    ''' <summary>
    ''' The label is right-aligned in 40 chars without a line break. The currency symbol and the
    ''' amount, right-aligned in 19, then finish the line.
    ''' </summary>
    Private Sub FilaTotal(etiqueta As String, monSim As String, valor As Decimal)
        T(etiqueta.PadLeft(ANCHO_DESC, " "c))
        PT(monSim & Num(valor).PadLeft(19, " "c))
    End Sub

    ''' <summary>
    ''' Compressed mode is restored after the text, and alignment returns to left only when
    ''' centering was set, so later lines keep their layout.
    ''' </summary>
    Private Sub PBig(Center As Boolean, s As String)
        Ctl(cBigOn)
        If Center Then Ctl(cCenter)
        T(s)
        Ctl(cCompr)
        NL()
        If Center Then Ctl(cLeft)
    End Sub

    Private Sub PC(s As String)
        Ctl(cCenter) : T(s) : NL() : Ctl(cLeft)
    End Sub

    Private Sub PT(s As String)
        Ctl(cLeft) : T(s) : NL()
    End Sub

    Private Function Num(d As Decimal) As String
        Return d.ToString("#,##0.00", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Recorta(s As String, n As Integer) As String
        Return If(s.Length > n, s.Substring(0, n), s)
    End Function

    ''' <summary>
    ''' Never returns Nothing: a null row, an unknown column or DBNull each give an empty string.
    ''' </summary>
    Private Shared Function Col(r As DataRow, c As String) As String
        Return If(r IsNot Nothing AndAlso r.Table.Columns.Contains(c) AndAlso Not IsDBNull(r(c)),
                  Convert.ToString(r(c)), "")
    End Function

    ''' <summary>
    ''' Empty or unparseable values become 0.
    ''' </summary>
    Private Shared Function Dec(r As DataRow, c As String) As Decimal
        Dim v As Decimal = 0
        Decimal.TryParse(Col(r, c), NumberStyles.Any, CultureInfo.InvariantCulture, v)
        Return v
    End Function

    ''' <summary>
    ''' Accepts '1' or 'true' in any case; anything else, including an empty value, is false.
    ''' </summary>
    Private Shared Function Bool(r As DataRow, c As String) As Boolean
        Dim s = Col(r, c)
        Return s = "1" OrElse s.ToLower() = "true"
    End Function

    ''' <summary>
    ''' Returns half the free space on a 42-char line, with CInt rounding halves to even. Length 30
    ''' gives 6, 31 gives 6 (5.5 rounds up), 33 gives 4 (4.5 rounds down), and 42 or more gives 0.
    ''' </summary>
    Private Shared Function EspaciosLoc(longitud As Integer) As Integer
        Const anchoTicket = 42
        Return If(anchoTicket - longitud > 0, CInt((anchoTicket - longitud) / 2), 0)
    End Function

    ''' <summary>
    ''' Appends code page 858 text without a line feed; callers add NL or use PT, PC or PBig.
    ''' </summary>
    Private Sub T(text As String)
        buffer.AddRange(System.Text.Encoding.GetEncoding(858).GetBytes(If(text, "")))
    End Sub

    Private Sub Ctl(b As Byte())
        buffer.AddRange(b)
    End Sub

    Private Sub NL()
        buffer.Add(LF)
    End Sub

    ''' <summary>
    ''' Copies the buffer to unmanaged memory for the printer helper and frees it in Finally. A
    ''' rejected send throws, which stops any further copies.
    ''' </summary>
    Private Sub EnviarBuffer()
        Dim raw As Byte() = buffer.ToArray()
        Dim len As Integer = raw.Length
        Dim handle As IntPtr = Marshal.AllocCoTaskMem(len)
        Try
            Marshal.Copy(raw, 0, handle, len)
            If Not rawPrinter.SendBytesToPrinter(printerName, handle, len) Then
                Throw New Exception("La impresora rechazó el documento (SendBytesToPrinter=falso).")
            End If
        Finally
            Marshal.FreeCoTaskMem(handle)
        End Try
    End Sub

End Class
