' Prints an electronic sales receipt on an ESC/POS thermal printer at 80 mm or a narrower dot
' width, once per requested copy. Comprobante80mm loads the sale's detail rows and brackets each
' copy with Eprint.StartPrint/EndPrint. ImprimirUnaCopia then prints the logo, company and branch
' header, document title, customer, table and delivery data, items, totals, payments, amount in
' words, QR codes and footer, and finally feeds and cuts the paper. Column widths and style
' commands live in module fields that ConfigurarModo rewrites at the start of every copy. Every
' layout helper reads those fields, so it must run first. A shared HashSet of normalized strings
' keeps the same address, phone or name from printing twice.
Imports RalraLio.BDTools
Imports System.IO

Module TicketComprobante80mm

    Private Const INTERLINEADO As Byte = 22

    ''' <summary>
    ''' The logo is printed at 58% of the paper's dot width; for example 384 dots gives CInt(222.72)
    ''' = 223.
    ''' </summary>
    Private Const FRACCION_LOGO As Double = 58 / 100

    ''' <summary>
    ''' Layout widths in characters; CANT + 2 spaces + DESC + IMP add up to ANCHO (7+2+42+12 = 63,
    ''' or 5+2+24+11 = 42 in narrow mode).
    ''' </summary>
    Private ANCHO As Integer = 63
    Private COL_CANT As Integer = 7
    Private COL_DESC As Integer = 42
    Private COL_IMP As Integer = 12
    ''' <summary>
    ''' Width the total labels are right-aligned into; the amount takes the remaining ANCHO -
    ''' ETIQUETA_TOTAL - 1 characters.
    ''' </summary>
    Private ETIQUETA_TOTAL As Integer = 49

    ''' <summary>
    ''' ESC ! print-mode strings; NEGRITA is sent before highlighted text and NORMAL right after it
    ''' to return to the base mode.
    ''' </summary>
    Private NEGRITA As String = ChrW(27) & "!" & ChrW(9)
    Private NORMAL As String = ChrW(27) & "!" & ChrW(5)
    Private FONT_BASE As String = ChrW(27) & "!" & ChrW(5)
    Private INTER_CMD As String = ChrW(27) & "3" & ChrW(24)

    ''' <summary>
    ''' Picks ESC 3 fixed line spacing when condensed and ESC 2 default spacing otherwise. A dot
    ''' width from 1 to 420 selects the 42-column layout; 0 or anything wider selects 63 columns.
    ''' ETIQUETA_TOTAL then comes out as 49 or 28.
    ''' </summary>
    Private Sub ConfigurarModo(condensado As Boolean, anchoPuntos As Integer)
        INTER_CMD = If(condensado, ChrW(27) & "3" & ChrW(24), ChrW(27) & "2")
        NORMAL = ChrW(27) & "!" & ChrW(5)
        NEGRITA = ChrW(27) & "!" & ChrW(9)
        FONT_BASE = ChrW(27) & "!" & ChrW(5)

        If anchoPuntos > 0 AndAlso anchoPuntos <= 420 Then
            ANCHO = 42
            COL_CANT = 5
            COL_DESC = 24
            COL_IMP = 11
        Else
            ANCHO = 63
            COL_CANT = 7
            COL_DESC = 42
            COL_IMP = 12
        End If
        ETIQUETA_TOTAL = ANCHO - 14
    End Sub

    ''' <summary>
    ''' Caches whether tbl_imprinters has a Condensado column: -1 not yet checked, 0 absent, 1
    ''' present. If the check throws, the cache stays at -1 and the next call checks again.
    ''' </summary>
    Private _colCondensado As Integer = -1
    ''' <summary>
    ''' Reads this terminal's Condensado flag for the document type and series. Condensed (True) is
    ''' the result when the column is absent, no single row matches, the value is NULL or anything
    ''' but "0", or any query fails.
    ''' </summary>
    Private Function ModoCondensado(td As String, serie As Integer) As Boolean
        Try
            If _colCondensado < 0 Then
                Dim chk = CargaDS("SELECT COUNT(*) c FROM information_schema.COLUMNS " &
                                  "WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_imprinters' " &
                                  "AND COLUMN_NAME='Condensado'")
                _colCondensado = If(chk IsNot Nothing AndAlso chk.Tables(0).Rows(0)("c").ToString() = "1", 1, 0)
            End If
            If _colCondensado = 0 Then Return True
            ' Apostrophes in the machine name are doubled, since the name goes straight into the
            ' SQL string literal.
            Dim pc = My.Computer.Name.Replace("'", "''")
            Dim ds = CargaDS("SELECT IFNULL(Condensado,1) v FROM tbl_imprinters " &
                             "WHERE td=" & SqlTexto(td) & " AND serie=" & serie &
                             " AND terminal='" & pc & "' LIMIT 1")
            If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count = 1 Then Return ds.Tables(0).Rows(0)("v").ToString() <> "0"
        Catch
        End Try
        Return True
    End Function

    Public Sub Comprobante80mm(
            Serie As Integer,
            Correlativo As Integer,
            TipDoc As String,
            Impresora As String,
            Optional Copias As Integer = 1,
            Optional PrefijoNC As String = "B",
            Optional ConQR As Boolean = True,
            Optional AbrirGaveta As Boolean = False,
            Optional ConLogo As Boolean = True,
            Optional AnchoPuntos As Integer = 0)

        Dim td = SqlTexto(TipDoc)

        ' Rows with flag P are sorted first by mapping P to 'A' ahead of B, R and V. This keeps
        ' all charged items above the single gratuity heading that the item loop prints at the
        ' first B/R/V row.
        Dim ds = CargaDS("SELECT * FROM vw_detalleventa" &
                         String.Format(" WHERE tipdoc={0} AND serie={1} AND documento={2}", td, Serie, Correlativo) &
                         "   AND flag IN('P','B','R','V') ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE, secuencia")
        If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then
            EventLogHelper.LogInfo("Comprobante80mm",
                "Sin detalle en vw_detalleventa. serie=" & Serie & " corr=" & Correlativo & " td=" & TipDoc)
            Exit Sub
        End If
        ' The first detail row also supplies the header and total columns such as Fecha, ruc,
        ' Moneda, Venta and SubTotal.
        Dim fila As DataRow = ds.Tables(0).Rows(0)

        Try

            Eprint.PrinterName = Impresora

            ' A copy count of zero or less still prints one copy.
            Dim tot = Math.Max(Copias, 1)
            For i = 1 To tot
                Eprint.StartPrint()
                ' The Finally closes each print job even when the copy fails. The exception then
                ' reaches the outer Catch, so the remaining copies and the drawer kick are skipped
                ' and the error is logged.
                Try
                    ImprimirUnaCopia(ds, fila, Serie, Correlativo, TipDoc, PrefijoNC, ConQR, ConLogo, AnchoPuntos)
                Finally
                    Try
                        Eprint.EndPrint(False)
                    Catch
                    End Try
                End Try
            Next
            If AbrirGaveta Then
                Eprint.AbrirCajonImpresora(Impresora)
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Comprobante80mm", ex,
                "serie=" & Serie & " corr=" & Correlativo & " td=" & TipDoc & " imp=" & Impresora)
        Finally
            ds.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Prints one complete receipt into the print job that the caller has already opened. Layout
    ''' mode is recomputed on every call, which costs one query per copy.
    ''' </summary>
    Private Sub ImprimirUnaCopia(ds As DataSet, fila As DataRow, Serie As Integer, Correlativo As Integer, TipDoc As String, PrefijoNC As String, ConQR As Boolean, ConLogo As Boolean, anchoPuntos As Integer)
        ConfigurarModo(ModoCondensado(TipDoc, Serie), anchoPuntos)
        ' ESC @ resets the printer, FS . cancels Kanji character mode, ESC t selects a character
        ' code table, and ESC a 0 sets left alignment.
        Eprint.PrintA(ChrW(27) & "@")
        Eprint.PrintA(ChrW(28) & ".")
        Eprint.PrintA(ChrW(27) & "t" & ChrW(2))
        Eprint.PrintA(FONT_BASE)
        Eprint.PrintA(INTER_CMD)
        Eprint.PrintA(ChrW(27) & "a" & ChrW(0))

        ' Normalized texts already printed; YaSeDijo checks against it so branch and table lines
        ' don't repeat them.
        Dim ya = New HashSet(Of String)(StringComparer.Ordinal)
        Dim moneda = "SOLES", simbolo = "S/ "
        LeerMoneda(fila, moneda, simbolo)

        Dim empRuc = ""
        Dim empAgradecer = False, empAgradecimiento = ""
        Dim empCondicionar = False, empCondiciones = ""
        Dim empSugerir = False, empSugerencias = ""

        If ConLogo Then
            Try
                Dim rutaBrand = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath),
                My.Application.Info.DirectoryPath & "\Logos\logog.png",
                Declaraciones.LogoEmpresaPath)
                If File.Exists(rutaBrand) Then

                    ' With no explicit dot width, the logo is scaled from Eprint.PUNTOS_80MM. Any
                    ' failure while loading or printing the logo is logged and the receipt
                    ' continues without it.
                    Dim wPx As Integer = If(anchoPuntos > 0, anchoPuntos, Eprint.PUNTOS_80MM)

                    Eprint.PrintLogoEscPosRaster(Eprint.RutaLogoRecortada(rutaBrand), CInt(wPx * FRACCION_LOGO))
                    Eprint.Print("")
                End If
            Catch ex As Exception
                EventLogHelper.LogInfo("Comprobante80mm", "logo omitido: " & ex.Message)
            End Try
        End If

        Dim ds_emp = CargaDS("SELECT * FROM tbl_empresa")
        If ds_emp IsNot Nothing AndAlso ds_emp.Tables(0).Rows.Count > 0 Then
            Dim em = ds_emp.Tables(0).Rows(0)
            empRuc = TxtCol(em, "id")
            ' The trade name is preferred over the legal name. When the trade name exists, the
            ' legal name is printed beneath it as well.
            Dim ncom = TxtCol(em, "NomComercial"),
            razon = If(ncom.Length > 0, ncom, TxtCol(em, "Nombre")),
            encab = razon & "  RUC: " & empRuc

            ' Name and RUC share one bold line only if they fit in ANCHO. Otherwise the RUC gets a
            ' separate line.
            If encab.Length <= ANCHO Then
                Centrado(encab, grande:=True)
                If ncom.Length > 0 Then Centrado(TxtCol(em, "Nombre"))
            Else
                Centrado(razon, grande:=True)
                If ncom.Length > 0 Then Centrado(TxtCol(em, "Nombre"))
                Centrado("RUC: " & empRuc)
            End If

            Dim dir = UnirVivos(" ", TxtCol(em, "Direccion"), TxtCol(em, "Dir2")),
            tel = TxtCol(em, "Telefonos")
            Centrado(dir)
            Centrado(tel)

            ya.Add(Normaliza(dir))
            ya.Add(Normaliza(tel))
            ya.Add(Normaliza(TxtCol(em, "Nombre")))
            ya.Add(Normaliza(ncom))

            empAgradecer = SiNo(em, "Agradecer")
            empAgradecimiento = TxtCol(em, "Agradecimiento")
            empCondicionar = SiNo(em, "Condicionar")
            empCondiciones = TxtCol(em, "Condiciones")
            empSugerir = SiNo(em, "Sugerir")
            empSugerencias = TxtCol(em, "Sugerencias")
            ds_emp.Dispose()
        End If

        Dim ds_suc = CargaDS("SELECT Descripcion, Direccion, Telefonos FROM tbl_terminales" &
                             String.Format(" WHERE id={0} AND tipdoc={1}", Serie, SqlTexto(TipDoc)))
        If ds_suc IsNot Nothing AndAlso ds_suc.Tables(0).Rows.Count > 0 Then
            Dim st = ds_suc.Tables(0).Rows(0)
            ' A branch field is printed only when it is non-empty and not already covered by a
            ' company line, and each printed field joins the set.
            For Each v In New String() {TxtCol(st, "Descripcion"), TxtCol(st, "Direccion"), TxtCol(st, "Telefonos")}
                If v.Length > 0 AndAlso Not YaSeDijo(ya, v) Then
                    Centrado(v)
                    ya.Add(Normaliza(v))
                End If
            Next
        End If
        If ds_suc IsNot Nothing Then ds_suc.Dispose()

        Dim Impreso = ""
        Dim Pre = ""
        Select Case TipDoc
            Case "01"
                Impreso = "FACTURA ELECTRÓNICA"
                Pre = "F"
            Case "03"
                Impreso = "BOLETA DE VENTA ELECTRÓNICA"
                Pre = "B"
            Case "07"
                Impreso = "NOTA DE CRÉDITO ELECTRÓNICA"
                Pre = PrefijoNC
            Case "08"
                Impreso = "NOTA DE DÉBITO ELECTRÓNICA"
                Pre = PrefijoNC
            Case Else
                Impreso = "COMPROBANTE ELECTRÓNICO"
                Pre = "X"
        End Select

        ' The document number is the prefix, the series padded to 3 digits and the correlative
        ' padded to 8. For example TipDoc "01", series 1 and correlative 245 give "F001-00000245",
        ' so the title is 34 characters and fits on one line.
        Dim numc = Pre & (Serie.ToString.PadLeft(3, "0"c)) & "-" & (Correlativo.ToString.PadLeft(8, "0"c))
        Dim tit = Impreso & "  " & numc
        If tit.Length <= ANCHO Then
            Centrado(tit, grande:=True)
        Else
            Centrado(Impreso, grande:=True)
            Centrado(numc, grande:=True)
        End If
        Regla()

        ' Re-asserts left alignment after the centered header lines.
        Eprint.PrintA(ChrW(27) & "a" & ChrW(0))
        Eprint.Print("FECHA: " & FechaTexto(fila, "Fecha", "dd/MM/yyyy") & "  HORA: " & FechaTexto(fila, "Hora", "HH:mm") & "  MON: " & moneda.ToUpperInvariant())

        Dim frRuc = TxtCol(fila, "ruc"),
            frRazon = TxtCol(fila, "RazonSocial")
        ' The customer counts as having a document when the ruc is all digits with 8 or more
        ' characters, or contains any non-digit. "20123456789" and "CE-123" qualify. "12345" does
        ' not, and the customer is then shown by name only.
        Dim tieneDoc As Boolean = (frRuc.Length >= 8 AndAlso frRuc.All(AddressOf Char.IsDigit)) OrElse
                                  (frRuc.Length > 0 AndAlso Not frRuc.All(AddressOf Char.IsDigit))
        If tieneDoc Then
            Dim etqDoc = If(TipDoc = "01", "RUC", "DOC")
            Envuelto(frRuc & " - " & frRazon, etqDoc & ": ")
        ElseIf frRazon.Length > 0 Then
            Envuelto(frRazon, "CLIENTE: ")
        End If
        ' The customer name is added to the set so a matching table or staff line is suppressed
        ' later.
        ya.Add(Normaliza(frRazon))

        Dim fDireccion = TxtCol(fila, "Direccion"),
        fDistrito = TxtCol(fila, "id_ubigeo")
        ' The ubigeo id is expanded through vw_ubigeo into district, province, region and country
        ' text, which is appended to the street address.
        If fDistrito.Length > 0 Then
            Dim ubdistrito = BuscarDato("SELECT CONCAT(Distrito,' ',Provincia,' ',Region,' ',Pais)" &
                                      String.Format(" FROM vw_ubigeo WHERE id={0} LIMIT 1", SqlTexto(fDistrito)), 0)
            If Not String.IsNullOrWhiteSpace(ubdistrito) Then
                fDireccion = (fDireccion & " " & ubdistrito).Trim()
            End If
        End If
        If fDireccion.Length > 0 Then Envuelto(fDireccion, "DIRECC.: ")

        ImprimirMesaYPersonas(Serie, Correlativo, TipDoc, ya)

        ImprimirDireccionEntrega(Serie, Correlativo, TipDoc)
        Regla()
        Eprint.Print("CANT.".PadRight(COL_CANT) & "  " & "DESCRIPCION".PadRight(COL_DESC) & "IMPORTE".PadLeft(COL_IMP))

        Regla()
        ' Anticipado is reset before the loop and turns True at the first item with id_Articulo
        ' "000000A". Those items also print their COMENTARIOS indented under the description
        ' column.
        Eprint.Anticipado = False
        Dim huboBon = False
        For Each row As DataRow In ds.Tables(0).Rows
            Dim flagDet = TxtCol(row, "flag")
            If (flagDet = "B" OrElse flagDet = "R" OrElse flagDet = "V") AndAlso Not huboBon Then
                Centrado("BONIFICACION - TRANSFERENCIA GRATUITA", grande:=True)
                huboBon = True
            End If
            If Not Eprint.Anticipado AndAlso TxtCol(row, "id_Articulo") = "000000A" Then Eprint.Anticipado = True
            ImprimirItem(NumCol(row, "Cantidad"), TxtCol(row, "DESCRIPCION"), NumCol(row, "Importe"))
            If TxtCol(row, "id_Articulo") = "000000A" Then
                Dim com = TxtCol(row, "COMENTARIOS")
                If com.Length > 0 Then Envuelto(com, Space(COL_CANT + 2))
            End If
        Next
        Regla()

        Dim totalVenta = NumCol(fila, "Venta")

        Dim totalSubTotal = NumCol(fila, "SubTotal")
        Dim totalImpuestos = NumCol(fila, "Impuestos")
        ' Discount, taxable base and IGV lines are skipped when their amount rounds to zero.
        LineaTotalSiHay("DESCUENTOS", simbolo, NumCol(fila, "Descuentos"))
        LineaTotalSiHay("OP. GRAVADA", simbolo, totalSubTotal)
        LineaTotalSiHay("IGV", simbolo, totalImpuestos)

        Dim anticipos = LeerAnticipos(Serie, Correlativo, TipDoc)
        ' When advance payments apply, the gross amount (SubTotal + Impuestos) is shown first,
        ' then each advance as a deduction. The final amount is the stored Venta value, not a sum
        ' computed here.
        If anticipos.Count > 0 Then
            LineaTotal("IMPORTE", simbolo, totalSubTotal + totalImpuestos)

            For Each a In anticipos
                LineaTotal("(-) " & a.Key, simbolo, a.Value)
            Next

            LineaTotal("TOTAL A PAGAR", simbolo, totalVenta, resaltado:=True)
        Else
            LineaTotal("TOTAL", simbolo, totalVenta, resaltado:=True)
        End If

        ImprimirMediosDePago(Serie, Correlativo, TipDoc, simbolo)

        Try
            ' The total is formatted to two decimals before conversion to words. If the conversion
            ' throws, the SON line is left out.
            Envuelto("SON: " & MoneyToText.Enletras(CDec(Format(totalVenta, "##,##0.00"))) & " " & moneda.ToUpperInvariant(), "")
        Catch
        End Try

        ' QR SUNAT (ticketera térmica).
        If ConQR Then
            Dim cadenaQr = TicketComprobante80mm.CadenaQR(empRuc, Serie, Correlativo, TipDoc)
            If (TipDoc = "07" OrElse TipDoc = "08") AndAlso cadenaQr.Length > 0 Then
                ' Credit and debit notes take their series letter from the printed header.
                Dim partesQr = cadenaQr.Split("|"c)
                If partesQr.Length > 2 AndAlso partesQr(2).Length > 0 Then
                    ' Example: a note built as "B001" with PrefijoNC "F" becomes "F001"; only the
                    ' first character of field 2 is replaced.
                    partesQr(2) = Pre & partesQr(2).Substring(1)
                    cadenaQr = String.Join("|", partesQr)
                End If
            End If
            If cadenaQr.Length > 0 Then
                Try
                    Eprint.PrintQrEscPos(cadenaQr, 4, 49)
                    Eprint.PrintA(ChrW(27) & "a" & ChrW(0))
                Catch exQR As Exception
                    EventLogHelper.LogInfo("Comprobante80mm", "QR no soportado: " & exQR.Message)
                End Try
            End If
        End If

        Centrado("REPRESENTACIÓN IMPRESA DE LA " & Impreso)
        If empAgradecer AndAlso empAgradecimiento.Length > 0 Then Centrado(empAgradecimiento)
        If empCondicionar AndAlso empCondiciones.Length > 0 Then Centrado(empCondiciones)
        If empSugerir AndAlso empSugerencias.Length > 0 Then Centrado(empSugerencias)
        ' The first URL found in the footer texts is also printed as a QR code under a terms
        ' heading. QR errors are logged and the footer continues.
        Dim terminosUrl = Eprint.ExtraerPrimeraUrl(empCondiciones & " " & empSugerencias & " " & empAgradecimiento)
        If terminosUrl.Length > 0 Then
            Try
                Centrado("TERMINOS Y CONDICIONES")
                Eprint.PrintQrEscPos(terminosUrl, 4, 49)
                Eprint.PrintA(ChrW(27) & "a" & ChrW(0))
            Catch exTerm As Exception
                EventLogHelper.LogInfo("Comprobante80mm", "QR terminos no soportado: " & exTerm.Message)
            End Try
        End If
        ' Restores default line spacing (ESC 2), feeds 4 lines (ESC d) and sends the ESC i cut
        ' command.
        Eprint.PrintA(ChrW(27) & "2")
        Eprint.PrintA(ChrW(27) & "d" & ChrW(4))
        Eprint.PrintA(ChrW(27) & "i" & vbCrLf)
    End Sub

    Private Sub ImprimirMesaYPersonas(Serie As Integer, Correlativo As Integer, TipDoc As String, yaImpreso As HashSet(Of String))
        Try
            Dim td = SqlTexto(TipDoc)
            ' These SQL expressions read the sale's comentarios as "...:terminal-venta"; for
            ' example "Pedido:3-1520" yields terminal 3 and sale 1520.
            Dim idTerm = "SUBSTRING_INDEX(SUBSTRING_INDEX(v.comentarios,':',-1),'-',1)"
            Dim idVenta = "SUBSTRING_INDEX(SUBSTRING_INDEX(v.comentarios,':',-1),'-',-1)"

            ' Single query returning the cashier (id_usuario up to '@'), the server (order vendor,
            ' else the sale's vendor), distinct non-empty preparers from non-cancelled kitchen
            ' orders, and the joined table list.
            Dim ds = CargaDS(
            "SELECT SUBSTRING_INDEX(v.id_usuario,'@',1) AS cajero, " &
            "      IFNULL((SELECT p.id_vendedor FROM tbl_pedidoh p" &
            String.Format("                WHERE p.id_terminal = {0} AND p.id_venta = {1}", idTerm, idVenta) &
            "                LIMIT 1), v.id_vendedor) AS atiende, " &
            "      (SELECT GROUP_CONCAT(DISTINCT c.actualizada_por ORDER BY c.actualizada_por " &
            "                           SEPARATOR ', ') FROM tbl_comandas c" &
            String.Format("         WHERE c.id_terminal = {0} AND c.id_venta = {1}", idTerm, idVenta) &
            "           AND c.estado <> 'ANULADA' " &
            "          AND IFNULL(c.actualizada_por,'') <> '') AS prepara, " &
            "      (SELECT GROUP_CONCAT(DISTINCT CONCAT(r.descripcion,' ',r.AREA) " &
            "                           SEPARATOR ', ') " &
            "         FROM tbl_pedidomesa m INNER JOIN vw_mesas r ON m.id_mesa = r.id" &
            String.Format("         WHERE m.id_terminal = {0} AND m.id_venta = {1}) AS mesa", idTerm, idVenta) &
            "  FROM tbl_ventah v" &
            String.Format(" WHERE v.id_terminal = {0} AND v.id_venta = {1}", Serie, Correlativo) &
            String.Format("   AND v.tipdoc = {0} LIMIT 1", td))
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
            Dim fila = ds.Tables(0).Rows(0)

            Dim mesa = TxtCol(fila, "mesa")
            If mesa.Length > 0 AndAlso Not YaSeDijo(yaImpreso, mesa) Then
                Eprint.Print("MESA   : " & mesa)
            End If

            Dim lineas As New List(Of KeyValuePair(Of String, String))
            For Each cand In New KeyValuePair(Of String, String)() {
                New KeyValuePair(Of String, String)("ATIENDE", TxtCol(fila, "atiende")),
                New KeyValuePair(Of String, String)("PREPARA", TxtCol(fila, "prepara")),
                New KeyValuePair(Of String, String)("CAJERO", TxtCol(fila, "cajero"))}
                If cand.Value.Length = 0 Then Continue For
                ' Roles held by the same normalized name are merged into one line. ATIENDE and
                ' CAJERO both "ANA" print as "ATIENDE/CAJERO: ANA".
                Dim idx = lineas.FindIndex(Function(x) Normaliza(x.Value) = Normaliza(cand.Value))
                If idx >= 0 Then
                    lineas(idx) = New KeyValuePair(Of String, String)(lineas(idx).Key & "/" & cand.Key, lineas(idx).Value)
                Else
                    lineas.Add(cand)
                End If
            Next
            For Each ln In lineas
                Envuelto(ln.Value, ln.Key.PadRight(7) & ": ")
            Next
            ds.Dispose()
        Catch
        End Try
    End Sub

    Private Sub ImprimirDireccionEntrega(Serie As Integer, Correlativo As Integer, TipDoc As String)
        Try
            Dim td = SqlTexto(TipDoc)
            Dim idTerm = "SUBSTRING_INDEX(SUBSTRING_INDEX(v.comentarios,':',-1),'-',1)"
            Dim idVenta = "SUBSTRING_INDEX(SUBSTRING_INDEX(v.comentarios,':',-1),'-',-1)"
            ' Matches only sales whose comentarios start with "Pedido:" and that have a
            ' tbl_pedidoentrega row for the referenced order. Missing fields come back as empty
            ' strings through IFNULL.
            Dim ds = CargaDS(
            "SELECT IFNULL(e.Direccion,'') AS Direccion, IFNULL(e.Distrito,'') AS Distrito, " &
            "      IFNULL(e.referencia,'') AS referencia, IFNULL(e.Telefono,'') AS Telefono, " &
            "      IFNULL(e.Nombres,'') AS Nombres " &
            " FROM tbl_ventah v " &
            " INNER JOIN tbl_pedidoentrega e ON e.id_terminal = " & idTerm & " AND e.id_venta = " & idVenta &
            String.Format(" WHERE v.id_terminal = {0} AND v.id_venta = {1} AND v.tipdoc = {2}", Serie, Correlativo, td) &
            "   AND v.comentarios LIKE 'Pedido:%' LIMIT 1")
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
            Dim f = ds.Tables(0).Rows(0)
            Dim dir = TxtCol(f, "Direccion")
            ' A blank delivery address suppresses the whole section, including its rule line.
            If dir.Trim().Length = 0 Then
                ds.Dispose()
                Exit Sub
            End If
            Regla()
            Eprint.Print("DIRECCION DE ENTREGA")
            Envuelto(dir, "DIR.  : ")
            Dim dist = TxtCol(f, "Distrito")
            If dist.Length > 0 Then Envuelto(dist, "DIST. : ")
            Dim refe = TxtCol(f, "referencia")
            If refe.Length > 0 Then Envuelto(refe, "REF.  : ")
            Dim recib = TxtCol(f, "Nombres")
            If recib.Length > 0 Then Envuelto(recib, "RECIBE: ")
            Dim tel = TxtCol(f, "Telefono")
            If tel.Length > 0 Then Eprint.Print("TELEF.: " & tel)
            ds.Dispose()
        Catch
        End Try
    End Sub

    Private Function LeerAnticipos(Serie As Integer, Correlativo As Integer, TipDoc As String) As List(Of KeyValuePair(Of String, Double))
        Dim lista As New List(Of KeyValuePair(Of String, Double))
        Try
            ' Each applied advance is labeled "ANTICIPO" plus the source document, prefixed F for
            ' td 01, B for 03, or the raw td otherwise. The source is found through the text of
            ' b.corr before its first '-'.
            Dim ds = CargaDS(
            "SELECT CONCAT('ANTICIPO ', IFNULL((SELECT CONCAT( " &
            "        CASE a.td WHEN '01' THEN 'F' WHEN '03' THEN 'B' ELSE a.td END, " &
            "        a.Documento) " &
            "       FROM tbl_anticipos a " &
            "      WHERE a.corr = SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr,'-',1),'-',-1)),'')) doc, " &
            "      b.Monto FROM tbl_antiaplicados b" &
            String.Format(" WHERE b.id_terminal={0} AND b.id_venta={1}", Serie, Correlativo) &
            String.Format("   AND b.TD={0}", SqlTexto(TipDoc)))
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Return lista
            For Each r As DataRow In ds.Tables(0).Rows
                Dim m = NumCol(r, "Monto")
                ' Zero amounts are dropped. The label is trimmed, so an advance without a matching
                ' source reads just "ANTICIPO".
                If m <> 0 Then lista.Add(New KeyValuePair(Of String, Double)(TxtCol(r, "doc").Trim(), m))
            Next
            ds.Dispose()
        Catch
        End Try
        Return lista
    End Function

    Private Sub ImprimirMediosDePago(Serie As Integer, Correlativo As Integer, TipDoc As String, simbolo As String)
        Try
            ' Payments print in secuencia order; a method missing from tbl_metodos is labeled
            ' "PAGO".
            Dim ds = CargaDS(
            "SELECT p.secuencia, " &
            "      IFNULL((SELECT descripcion FROM tbl_metodos WHERE id=p.id_tpago),'PAGO') referencia, " &
            "      p.Dinero, p.Cambio FROM tbl_pagos p" &
            String.Format(" WHERE p.id_terminal={0} AND p.id_venta={1}", Serie, Correlativo) &
            String.Format("   AND p.tipdoc={0} ORDER BY p.secuencia", SqlTexto(TipDoc)))
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Return
            For Each r As DataRow In ds.Tables(0).Rows
                LineaTotal(TxtCol(r, "referencia"), simbolo, NumCol(r, "Dinero"))
                ' Change is printed only when it is positive.
                If NumCol(r, "Cambio") > 0 Then LineaTotal("VUELTO", simbolo, NumCol(r, "Cambio"))
            Next
            ds.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the pipe-separated QR text: RUC, tipdoc, series (F for 01, otherwise B, plus the
    ''' 3-digit terminal), sale number, rounded IGV and total, date, customer document type and id,
    ''' with a trailing pipe. The result is an empty string if no sale-and-customer row matches or
    ''' the query fails.
    ''' </summary>
    Private Function CadenaQR(ruc As String, Serie As Integer, Correlativo As Integer, TipDoc As String) As String
        Try
            Dim p = BuscarDato("SELECT CONCAT(tipdoc,'|',  " &
                                 "CONCAT(CASE WHEN tipdoc='01' THEN 'F' ELSE 'B' END, LPAD(id_terminal,3,'0')),  " &
                                 "'|',id_venta,'|',ROUND(Impuestos,2),'|',ROUND(venta,2),'|',  " &
                                 "CAST(fechahora AS DATE),'|',id_tipdoc,'|',a.id_cliente,'|') FROM (tbl_ventah a " &
                                 "INNER JOIN tbl_clientes b ON a.id_cliente=b.ruc)" &
                                 String.Format(" WHERE id_terminal={0} AND id_venta={1}", Serie, Correlativo) &
                                 String.Format("   AND tipdoc={0}", SqlTexto(TipDoc)), 0)
            If String.IsNullOrWhiteSpace(p) Then Return ""
            Return ruc & "|" & p
        Catch
            Return ""
        End Try
    End Function

    Private Sub ImprimirItem(cantidad As Double, descripcion As String, importe As Double)
        ' The quantity and amount sit on the first description line, and continuation lines are
        ' indented past the quantity column. An empty description still yields one line.
        Dim lineas = PartirEnLineas(descripcion, COL_DESC)
        If lineas.Count = 0 Then lineas.Add("")
        Eprint.Print(
            Format(cantidad, "##,##0.00").PadLeft(COL_CANT) & "  " &
            lineas(0).PadRight(COL_DESC) &
            Format(importe, "##,##0.00").PadLeft(COL_IMP)
        )
        For i = 1 To lineas.Count - 1
            Eprint.Print(Space(COL_CANT + 2) & lineas(i))
        Next
    End Sub

    Private Sub LineaTotal(etiqueta As String, simbolo As String, monto As Double, Optional resaltado As Boolean = False)
        ' Example at 63 columns: "TOTAL" is right-aligned in 49 characters, then a space, then "S/
        ' 1,234.50" right-aligned in 13.
        Dim s = etiqueta.PadLeft(ETIQUETA_TOTAL) & " " & (simbolo & Format(monto, "##,##0.00")).PadLeft(ANCHO - ETIQUETA_TOTAL - 1)
        If resaltado Then
            Eprint.Print(NEGRITA & s & NORMAL)
        Else
            Eprint.Print(s)
        End If
    End Sub

    ''' <summary>
    ''' Joins only the non-blank parts, trimmed, so missing address pieces leave no doubled
    ''' separators.
    ''' </summary>
    Private Function UnirVivos(sep As String, ParamArray partes() As String) As String
        Dim vivos As New List(Of String)
        For Each s In partes
            If Not String.IsNullOrWhiteSpace(s) Then vivos.Add(s.Trim())
        Next
        Return String.Join(sep, vivos)
    End Function

    Private Sub LineaTotalSiHay(etiqueta As String, simbolo As String, monto As Double)
        If Math.Abs(monto) < 0.005 Then Exit Sub
        LineaTotal(etiqueta, simbolo, monto)
    End Sub

    ''' <summary>
    ''' Uppercases and collapses spaces and the punctuation , . - ( ) so "Av. Lima-123" and "AV LIMA
    ''' 123" compare equal.
    ''' </summary>
    Private Function Normaliza(s As String) As String
        If s Is Nothing Then Return ""
        Return String.Join(" ", s.ToUpperInvariant() _
            .Split(New Char() {" "c, ","c, "."c, "-"c, "("c, ")"c}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    ''' <summary>
    ''' Texts shorter than 4 normalized characters are never treated as repeats. Otherwise equality
    ''' or containment in either direction counts as a match.
    ''' </summary>
    Private Function YaSeDijo(ya As HashSet(Of String), texto As String) As Boolean
        Dim t = Normaliza(texto)
        If t.Length < 4 Then Return False
        For Each s In ya
            If s.Length < 4 Then Continue For
            If s = t OrElse s.Contains(t) OrElse t.Contains(s) Then Return True
        Next
        Return False
    End Function

    Private Sub Regla()
        Eprint.Print(New String("-"c, ANCHO))
    End Sub

    ''' <summary>
    ''' Wraps the text at ANCHO and centers each line with ESC a "1", adding bold when grande is
    ''' set. Left alignment is restored afterwards because later Print calls assume it.
    ''' </summary>
    Private Sub Centrado(texto As String, Optional grande As Boolean = False)
        If String.IsNullOrWhiteSpace(texto) Then Exit Sub
        For Each ln In PartirEnLineas(texto, ANCHO)
            If grande Then
                Eprint.Print(NEGRITA & ChrW(27) & "a" & "1" & ln & NORMAL)
            Else
                Eprint.Print(ChrW(27) & "a" & "1" & ln)
            End If
        Next
        Eprint.PrintA(ChrW(27) & "a" & ChrW(0))
    End Sub

    ''' <summary>
    ''' The label precedes the first line only; later lines get spaces of the same width. Text wraps
    ''' at ANCHO minus the label length.
    ''' </summary>
    Private Sub Envuelto(texto As String, etiqueta As String)
        If String.IsNullOrWhiteSpace(texto) Then Exit Sub
        Dim sangria = Space(etiqueta.Length)
        Dim lineas = PartirEnLineas(texto, ANCHO - etiqueta.Length)
        For i = 0 To lineas.Count - 1
            Eprint.Print((If(i = 0, etiqueta, sangria)) & lineas(i))
        Next
    End Sub

    ''' <summary>
    ''' Greedy word wrap over each source line. Words longer than the width are cut into width-sized
    ''' pieces; for example width 10 with "ABCDEFGHIJKLM xy" gives "ABCDEFGHIJ" and "KLM xy". Empty
    ''' text or a width of 0 or less returns an empty list, and a blank source line yields one empty
    ''' entry.
    ''' </summary>
    Private Function PartirEnLineas(texto As String, ancho As Integer) As List(Of String)
        Dim res As New List(Of String)
        If String.IsNullOrEmpty(texto) OrElse ancho <= 0 Then Return res
        For Each porLinea In texto.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
            Dim cur = ""
            For Each palabra In porLinea.Split(" "c)
                If palabra.Length = 0 Then Continue For
                While palabra.Length > ancho
                    If cur.Length > 0 Then res.Add(cur) : cur = ""
                    res.Add(palabra.Substring(0, ancho))
                    palabra = palabra.Substring(ancho)
                End While
                If cur.Length = 0 Then
                    cur = palabra
                ElseIf cur.Length + 1 + palabra.Length <= ancho Then
                    cur &= " " & palabra
                Else
                    res.Add(cur)
                    cur = palabra
                End If
            Next
            res.Add(cur)
        Next
        Return res
    End Function

    ''' <summary>
    ''' An empty string stands in for a missing row, missing column, DBNull or any read error.
    ''' Values are trimmed.
    ''' </summary>
    Private Function TxtCol(fila As DataRow, nombre As String) As String
        Try
            If fila Is Nothing OrElse Not fila.Table.Columns.Contains(nombre) Then Return ""
            If IsDBNull(fila(nombre)) Then Return ""
            Return fila(nombre).ToString().Trim()
        Catch
            Return ""
        End Try
    End Function

    Private Function NumCol(fila As DataRow, nombre As String) As Double
        Dim t = TxtCol(fila, nombre)
        If t.Length = 0 Then Return 0
        Dim d As Double
        ' Parsing follows the current culture; unparsable text counts as 0.
        If Double.TryParse(t, d) Then Return d
        Return 0
    End Function

    Private Function SiNo(fila As DataRow, nombre As String) As Boolean
        Dim t = TxtCol(fila, nombre)
        ' True only for "1" or "true" in any letter case.
        Return (t = "1" OrElse t.ToUpperInvariant() = "TRUE")
    End Function

    Private Function FechaTexto(fila As DataRow, nombre As String, formato As String) As String
        Dim t = TxtCol(fila, nombre)
        If t.Length = 0 Then Return ""
        Dim dt As DateTime
        ' Unparsable date text is printed as stored rather than dropped.
        If DateTime.TryParse(t, dt) Then Return Format(dt, formato)
        Return t
    End Function

    ''' <summary>
    ''' The ByRef defaults stay in place when the currency id is 0 or less, not found, or the lookup
    ''' fails. A found symbol always ends in exactly one space.
    ''' </summary>
    Private Sub LeerMoneda(fila As DataRow, ByRef descripcion As String, ByRef simbolo As String)
        Try
            Dim mon = CInt(NumCol(fila, "Moneda"))
            If mon <= 0 Then Exit Sub
            Dim ds = CargaDS($"SELECT descripcion, simbolo FROM tbl_monedas WHERE id={mon}")
            If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                Dim d = TxtCol(ds.Tables(0).Rows(0), "descripcion")
                Dim s = TxtCol(ds.Tables(0).Rows(0), "simbolo")
                If d.Length > 0 Then descripcion = d
                If s.Length > 0 Then simbolo = s.TrimEnd() & " "
                ds.Dispose()
            End If
        Catch
        End Try
    End Sub

    Private Function SqlTexto(valor As String) As String
        ' Wraps the value in single quotes after doubling backslashes and apostrophes; Nothing
        ' becomes ''.
        Return "'" & (If(valor, "").Replace("\", "\\").Replace("'", "''")) & "'"
    End Function

End Module
