' Prints a customer order ticket on an 80 mm receipt printer by sending ESC/POS control sequences
' through Eprint. The order lines come from vw_detallepedido, and the company header comes from
' TBL_EMPRESA. Branch data comes from TBL_TERMINALES, and advance payments come from
' tbl_pagoacuenta. Output runs in a fixed order: logo, company and branch lines, order header,
' item lines, totals, advance and balance, footer texts, optional QR code, and finally the block
' from ImprimirBloqueEscritorio. The Iniciado flag ties the open print job to the error handler.
Imports System.Drawing.Printing
Imports System.IO
Imports System.IO.Ports

Module TiketPedido80mm

    ''' <summary>
    ''' Serie and Correlativo select the order, and Impresora names the target printer. The
    ''' order-level fields such as date, client and totals are read from the first detail row.
    ''' </summary>
    Sub Pedido80mm(Serie As Integer, Correlativo As Integer, Impresora As String)
        ' Any runtime error, including a failed CDate or a null boolean cast, jumps to L0 and
        ' skips the rest of the ticket.
        On Error GoTo L0
        Dim Cadena, Sucursal As String
        Dim i, sep, Numpag As Integer
        ' Iniciado is True only between StartPrint and the normal EndPrint, so the handler closes
        ' a job only when one is open.
        Dim Iniciado As Boolean = False

        ' Mapping flag P to 'A' sorts regular items before the B, R and V rows, then by SECU_PADRE
        ' and secuencia. This ordering lets the bonus banner appear once, between the two groups.
        Cadena = "select * from vw_detallepedido where " & " serie=" & Serie & " and documento=" & Correlativo & " AND flag in('P','B','R','V') " & " ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
        i = 0
        sep = 0
        Numpag = 5
        Eprint.Anticipado = False
        Dim ds As New DataSet
        ds = CargaDS(Cadena)
        ' When the order has no matching rows, no print job is started and nothing is printed.
        If ds.Tables(0).Rows.Count > 0 Then
            Eprint.PrinterName = Impresora
            Eprint.StartPrint()
            Iniciado = True
            ' ESC @ is the ESC/POS printer initialize command, and FS . cancels Kanji character
            ' mode.
            Eprint.PrintA(Chr(27) & "@")
            Eprint.PrintA(Chr(27) & "@")
            Eprint.PrintA(Chr(28) & ".")
            ' ESC t selects the character code table used for the accented text that follows.
            Eprint.PrintA(Chr(27) & "t" & Chr(2))
            Eprint.PrintA(Chr(27) & "!" & Chr(5))  '///Courier 10-Normal
            ' When no configured logo path exists, the code falls back to Logos\logog.png under
            ' the application folder. The logo is printed only if that file exists.
            Dim RutaLogo As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logog.png", Declaraciones.LogoEmpresaPath)
            If File.Exists(RutaLogo) Then
                Eprint.PrintLogoEscPosRaster(Eprint.RutaLogoRecortada(RutaLogo), 334)
            End If
            Dim moneda As String = ds.Tables(0).Rows(0).Item("Moneda").ToString
            Dim moneda1 As String = ds.Tables(0).Rows(0).Item("Moneda").ToString


            Dim Agradeci As Boolean = False
            Dim Agradecimiento As String = ""
            Dim Condici As Boolean = False
            Dim Condiciones As String = ""
            Dim Suger As Boolean = False
            Dim Sugerencias As String = ""

            Dim _Telefonos As String = ""
            Dim _NombreComercial As String = ""
            Dim _RazonSocial As String = ""
            Dim _dir As String = ""
            Dim _Web As String = ""

            Dim _dtx As New DataSet
            _dtx = CargaDS("SELECT * FROM TBL_EMPRESA WHERE ESTADO=1")
            ' The company block is used only when exactly one active company row exists. With zero
            ' rows or several, the header texts stay empty and the three footer flags stay False.
            If _dtx.Tables(0).Rows.Count = 1 Then
                _NombreComercial = _dtx.Tables(0).Rows(0).Item(4).ToString.Trim
                _RazonSocial = _dtx.Tables(0).Rows(0).Item(1).ToString.Trim
                _dir = (_dtx.Tables(0).Rows(0).Item(2).ToString.Trim & " " & _dtx.Tables(0).Rows(0).Item(3).ToString.Trim).Trim
                _Telefonos = _dtx.Tables(0).Rows(0).Item(6).ToString.Trim
                ' The trade name is printed in large type when present, with the legal name below
                ' it. Otherwise the legal name takes the large line.
                Eprint.Print(Eprint.eBigCharOn(8) & Chr(27) & "a1" & If(_NombreComercial.Length > 0, _NombreComercial, _RazonSocial) & Chr(27) & "!" & Chr(5))
                If _NombreComercial.Length > 0 Then
                    Eprint.Print(Chr(27) & "a1" & _RazonSocial)
                End If
                Eprint.Print(Chr(27) & "a1" & "RUC: " & _dtx.Tables(0).Rows(0).Item(0).ToString)
                If _dir.Length > 0 Then
                    Eprint.Print(Chr(27) & "a1" & _dir)
                End If
                If _Telefonos.Length > 0 Then
                    Eprint.Print(Chr(27) & "a1" & _Telefonos)
                End If
                ' These assignments convert the column values to Boolean. A DBNull here raises an
                ' error that goes to the handler.
                Agradeci = _dtx.Tables(0).Rows(0).Item("Agradecer")
                Agradecimiento = _dtx.Tables(0).Rows(0).Item("Agradecimiento").ToString
                Condici = _dtx.Tables(0).Rows(0).Item("Condicionar")
                Condiciones = _dtx.Tables(0).Rows(0).Item("Condiciones").ToString
                Suger = _dtx.Tables(0).Rows(0).Item("Sugerir")
                Sugerencias = _dtx.Tables(0).Rows(0).Item("Sugerencias").ToString
            End If
            _dtx.Dispose()

            Dim CantColumnas As Integer = 63
            Eprint.PrintA(Chr(27) & "x" & Chr(1))

            ' Branch description, address and phones come back as one '|'-joined string, which is
            ' split into separate lines.
            Sucursal = BuscarDato("SELECT CONCAT(DESCRIPCION,'|',DIRECCION,'|',telefonos) sucu FROM TBL_TERMINALES WHERE ID=" & Serie & " AND TIPDOC='PD'", 0)
            Dim _sucs As String() = Sucursal.Split("|"c)
            ' Each value is wrapped in '|' so that Contains matches whole entries only. For
            ' example, "|AV. LIMA 123|" will not match inside "|AV. LIMA 1234|".
            Dim _datosComprobados As String =
                "|" & _dir.Trim().ToUpper() & "|" &
                _Telefonos.Trim().ToUpper() & "|" &
                _RazonSocial.Trim().ToUpper() & "|" &
                _NombreComercial.Trim().ToUpper() & "|"

            For Each suc In _sucs
                Dim sucTrim As String = suc.Trim()
                ' A branch value equal to a company value, ignoring case and surrounding spaces,
                ' is skipped. Each printed value is added to the list, so a repeat within the
                ' branch data also prints once.
                If sucTrim.Length > 0 AndAlso Not _datosComprobados.Contains("|" & sucTrim.ToUpper() & "|") Then
                    Eprint.Print(Chr(27) & "a1" & sucTrim)
                    _datosComprobados &= sucTrim.ToUpper() & "|"
                End If
            Next

            ' Serie 1 and Documento 42 give "ORDEN 001-0000042".
            Dim Cabecera As String = "ORDEN " & ds.Tables(0).Rows(0).Item("Serie").ToString.PadLeft(3, "0") & "-" & ds.Tables(0).Rows(0).Item("Documento").ToString.PadLeft(7, "0")
            Eprint.Print("-".PadRight(CantColumnas, "-"))
            Eprint.Print(Eprint.eBigCharOn(8) & Chr(27) & "a1" & Cabecera & Chr(27) & "!" & Chr(5))
            Eprint.Print("-".PadRight(CantColumnas, "-"))
            Eprint.PrintA(Chr(27) & "x" & Chr(0))
            Eprint.Print("FECHA: " & Strings.Format(CDate(ds.Tables(0).Rows(0).Item("Fecha").ToString), "dd/MM/yyyy"))
            Eprint.Print("MONEDA: " & moneda.ToUpper)
            Eprint.Print(Eprint.eBigCharOn(8) & "CLIENTE: " & ds.Tables(0).Rows(0).Item("ruc").ToString & "-" & ds.Tables(0).Rows(0).Item("Cliente").ToString & Chr(27) & "!" & Chr(5))

            Dim direccion As String = ds.Tables(0).Rows(0).Item("Direccion").ToString & " " & BuscarDato("SELECT CONCAT(DISTRITO,' ', pROVINCIA,' ', rEGION,' ', pAIS) Direccion FROM vw_ubigeo WHERE ID='" & ds.Tables(0).Rows(0).Item("id_ubigeo").ToString & "'", 0)
            ' The despatch date line is printed only when ModoTrabajo is 0.
            If BDTools.ModoTrabajo = 0 Then
                Dim fechaentrega As String = "FECHA DE DESPACHO: " & Strings.Format(CDate(ds.Tables(0).Rows(0).Item("FechaDespacho").ToString), "dd/MM/yyyy")
                Eprint.Print("-".PadRight(CantColumnas, "-"))
                Eprint.Print(Space(Espacios(fechaentrega.Trim.Length)) & fechaentrega)
            End If

            Dim flagBonif As Boolean = False
            Eprint.Print("-".PadRight(CantColumnas, "-"))
            Dim ch1 = "CANT."
            Dim ch2 = "DESCRIPCION"
            Dim ch3 = "IMPORTE"
            Eprint.PrintA(Eprint.eBigCharOn(8) & ch1 & Chr(27) & "!" & Chr(5))
            Eprint.PrintA(Eprint.eBigCharOn(8) & ch2.PadLeft(20, " ") & Chr(27) & "!" & Chr(5))
            Eprint.Print(Eprint.eBigCharOn(8) & ch3.PadLeft(20, " ") & Chr(27) & "!" & Chr(5))
            Eprint.Print("-".PadRight(CantColumnas, "-"))

            For Each item In ds.Tables(0).Rows
                ' flagBonif makes the free-transfer banner print once, before the first B, R or V
                ' row.
                If item("flag").ToString = "B" Or item("flag").ToString = "R" Or item("flag").ToString = "V" Then
                    If flagBonif = False Then
                        Eprint.Print(Eprint.eBigCharOn(8) & Chr(27) & "a1" & "BONIFICACION - TRANSFERENCIA GRATUITA" & Chr(27) & "!" & Chr(5))
                        flagBonif = True
                    End If
                End If
                ' The amount passed is the price before discount. For example, Importe 90 and
                ' descuentod 10 give 100, with the discount and its percentage passed separately.
                Eprint.PrintItemEscPos(item("Cantidad"), item("DESCRIPCION").ToString, item("observaciones").ToString.Trim, item("Importe") + item("descuentod"), item("descuentod"), item("porc_descuento"))
            Next
            Eprint.Print("-".PadRight(CantColumnas, "-"))
            Dim tot As String = "TOTAL  "
            Dim sub0 As String = "IMPORTE  "
            Dim desc As String = "DSCTO  "
            Dim grav As String = "OP. GRAVADA  "
            Dim igv As String = "IGV  "
            ' Only the exact text "SOLES" yields "S/."; any other currency prints as "USD".
            Dim _Moneda As String = IIf(moneda = "SOLES", "S/.", "USD")
            Dim CntDig As Integer = 19
            ' Each total line is a label right-aligned in 40 columns, followed by the currency
            ' symbol and the amount right-aligned in 19. For example, 1234.5 is formatted as
            ' "1,234.50".
            Dim NewImpor As String = Format(CDbl(ds.Tables(0).Rows(0).Item("Venta")), "###,##0.00")
            Eprint.PrintA(sub0.PadLeft(40, " "))
            Eprint.Print(_Moneda & NewImpor.PadLeft(CntDig, " "))
            Dim NewDescto As String = Format(CDbl(ds.Tables(0).Rows(0).Item("Descuentos")), "###,##0.00")
            Eprint.PrintA(desc.PadLeft(40, " "))
            Eprint.Print(_Moneda & NewDescto.PadLeft(CntDig, " "))
            Dim NewSubTot As String = Format(CDbl(ds.Tables(0).Rows(0).Item("SubTotal")), "###,##0.00")
            Eprint.PrintA(grav.PadLeft(40, " "))
            Eprint.Print(_Moneda & NewSubTot.PadLeft(CntDig, " "))
            Dim NewIgv As String = Format(CDbl(ds.Tables(0).Rows(0).Item("Impuestos")), "###,##0.00")
            Eprint.PrintA(igv.PadLeft(40, " "))
            Eprint.Print(_Moneda & NewIgv.PadLeft(CntDig, " "))
            Dim NewTot As String = Format(CDbl(ds.Tables(0).Rows(0).Item("Venta")), "###,##0.00")
            Eprint.PrintA(tot.PadLeft(40, " "))
            Eprint.Print(_Moneda & NewTot.PadLeft(CntDig, " "))

            ' This query sums advance payments for the terminal and order held in Lblterminal and
            ' LblCorrelativo. ifnull turns "no payments" into 0, which skips the block.
            Dim NewAnt As Double = CDbl(BuscarDato("select ifnull((select sum(Monto) from tbl_pagoacuenta pa where pa.id_terminal=" & Lblterminal & " and pedido=" & LblCorrelativo & "),0)", 0))
            If NewAnt > 0 Then
                Dim Ant As String = "ANTICIPO  "
                Dim sald As String = "SALDO  "
                Dim Tot1 As Double = CDbl(ds.Tables(0).Rows(0).Item("Venta"))
                ' The balance is the sale total minus the advances. For example, Venta 500 with
                ' 200 paid prints SALDO 300.00.
                Dim sld As Double = Tot1 - NewAnt
                Eprint.Print("-".PadRight(CantColumnas, "-"))
                Eprint.PrintA(Ant.PadLeft(40, " "))
                Eprint.Print(_Moneda & Format(NewAnt, "###,##0.00").PadLeft(CntDig, " "))
                Eprint.PrintA(sald.PadLeft(40, " "))
                Eprint.Print(_Moneda & Format(sld, "###,##0.00").PadLeft(CntDig, " "))
            End If

            ' The footer texts are printed only when their flag in the company row is set, so they
            ' are never printed when the company block was skipped.
            If Agradeci = True Then
                Eprint.Print(Chr(27) & "a1" & Agradecimiento)

            End If

            If Condici = True Then
                Eprint.Print(Condiciones.ToUpper)

            End If

            If Suger = True Then
                Eprint.Print(Chr(27) & "a1" & Sugerencias.ToUpper)

            End If

            ' The search covers conditions, then suggestions, then thanks, and the first URL found
            ' becomes the QR code. When none is found, neither the title nor the code is printed.
            Dim _LinkQR As String = Eprint.ExtraerPrimeraUrl(Condiciones & " " & Sugerencias & " " & Agradecimiento)
            If _LinkQR.Length > 0 Then
                Eprint.Print(Chr(27) & "a1" & "TERMINOS Y CONDICIONES")
                Eprint.PrintQrEscPos(_LinkQR, 4, 49)
            End If

            CampanaNordavik.ImprimirBloqueEscritorio()

            ' Iniciado is cleared before EndPrint, so an error raised inside EndPrint does not
            ' make the handler end the job a second time.
            Iniciado = False
            Eprint.EndPrint(True)

        End If
        ' ds is disposed only on the normal path; the error path leaves through the handler
        ' without this call.
        ds.Dispose()
        Exit Sub
L0:
        ' The handler ends any open job before showing the error text, so the printer is not left
        ' with an unfinished job.
        If Iniciado Then Eprint.EndPrint(True)
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Prirorio Negocios")
    End Sub


End Module
