''' <summary>
''' Lector de archivos del BCP. Reconoce 2 formatos de CSV (separador coma):
''' 1) Lista de cuentas: una cuenta por fila, sin movimientos.
''' 2) Estado de cuenta: cabecera de la cuenta (CUENTA/TIPO/MONEDA), fila de saldos
'''    y, bajo la fila de encabezado, los movimientos.
''' </summary>
Public Class BcpParser
    Implements ITesoreriaParser

    Public ReadOnly Property Nombre As String Implements ITesoreriaParser.Nombre
        Get
            Return "BCP"
        End Get
    End Property

    Public ReadOnly Property IdBanco As String Implements ITesoreriaParser.IdBanco
        Get
            Return "02"
        End Get
    End Property

    Public Function Detecta(ByVal lineas As String()) As Boolean Implements ITesoreriaParser.Detecta
        ' Here and in Parsear the list format is tested first, so a file matching both formats is
        ' read as an account list.
        Return EsListaCuentas(lineas) OrElse EsMovimientos(lineas)
    End Function

    ' ---------- Detección de formato ----------

    Private Function EsListaCuentas(ByVal lineas As String()) As Boolean
        ' Cabecera: TIPO DE CUENTA,MONEDA,CUENTA - TITULAR,ESTADO,SALDO LIQUIDO,...
        For Each l In lineas.Take(4)
            ' Only the first 4 lines are searched, so a header further down is not recognized.
            Dim u = l.ToUpperInvariant()
            If u.Contains("CUENTA - T") AndAlso u.Contains("SALDO L") Then Return True
        Next
        Return False
    End Function

    Private Function EsMovimientos(ByVal lineas As String()) As Boolean
        ' En el formato de cuenta el encabezado de movimientos trae "DESCRIPCIÓN", "OPERACIÓN" y "MONTO"
        For Each l In lineas.Take(12)
            Dim u = l.ToUpperInvariant()
            ' Matching partial words finds the header with or without accents.
            If u.Contains("DESCRIPCI") AndAlso u.Contains("OPERACI") AndAlso u.Contains("MONTO") Then Return True
        Next
        Return False
    End Function

    ' ---------- Parseo ----------

    Public Function Parsear(ByVal lineas As String()) As ResultadoImport Implements ITesoreriaParser.Parsear
        If EsListaCuentas(lineas) Then Return ParsearListaCuentas(lineas)
        If EsMovimientos(lineas) Then Return ParsearMovimientos(lineas)
        Return New ResultadoImport With {.Exitoso = False, .Mensaje = "No es un formato BCP reconocido."}
    End Function

    ''' <summary>Lee la lista de cuentas (sin movimientos); queda la última cuenta de la lista.</summary>
    Private Function ParsearListaCuentas(ByVal lineas As String()) As ResultadoImport
        Dim r As New ResultadoImport With {.Formato = "BCP_CTAS", .IdBanco = "02"}

        ' Starting at 1 skips the header row. Each row overwrites r.Cuenta, so only the last
        ' account is kept.
        For i = 1 To lineas.Length - 1
            Dim f = TesoreriaCsv.SplitCsv(lineas(i))
            If TesoreriaCsv.Col(f, 2) = "" Then Continue For

            ' "<número> - <titular>"
            Dim raw = TesoreriaCsv.Col(f, 2)
            Dim numero = raw
            Dim sep = raw.IndexOf(" - ")
            ' With no " - " in the text, or one at the very start, the whole text is kept as the
            ' number.
            If sep > 0 Then numero = raw.Substring(0, sep).Trim()

            ' The holder is the text after " - " in column 2. Any type not starting
            ' with "C", including an empty one, becomes Ahorro.
            Dim cta As New CuentaBancariaImport With {
                .IdBanco = "02",
                .Tipo = If(TesoreriaCsv.Col(f, 0).ToUpperInvariant().StartsWith("C"), "Corriente", "Ahorro"),
                .MonedaTexto = TesoreriaCsv.Col(f, 1),
                .IdMoneda = TesoreriaCsv.IdMonedaDe(TesoreriaCsv.Col(f, 1)),
                .Numero = numero,
                .Titular = If(sep > 0, raw.Substring(sep + 3).Trim(), ""),
                .Estado = TesoreriaCsv.Col(f, 3),
                .SaldoLiquido = TesoreriaCsv.ParseMonto(TesoreriaCsv.Col(f, 4)),
                .SaldoNoDisp = TesoreriaCsv.ParseMonto(TesoreriaCsv.Col(f, 5)),
                .SaldoContable = TesoreriaCsv.ParseMonto(TesoreriaCsv.Col(f, 6))}
            r.Cuenta = cta
        Next

        r.Exitoso = r.Cuenta IsNot Nothing
        r.Mensaje = If(r.Exitoso, "Lista de cuentas BCP leída.", "No se encontró ninguna cuenta en el archivo.")
        Return r
    End Function

    ''' <summary>
    ''' Lee el estado de cuenta del BCP: los datos de la cuenta (CUENTA, TIPO DE CUENTA, MONEDA),
    ''' la fila de saldos (SALDO LIQUIDO / NO DISPONIBLE / CONTABLE) y, bajo la fila de encabezado
    ''' (FECHA, FECHA V., DESCRIPCIÓN, OPERACIÓN, MONTO, AGENCIA, USUARIO, REFERENCIA, SALDO...),
    ''' los movimientos hasta la primera línea vacía. Si el archivo trae varios bloques, se toma el último.
    ''' </summary>
    Private Function ParsearMovimientos(ByVal lineas As String()) As ResultadoImport
        Dim r As New ResultadoImport With {.Formato = "BCP_MOV", .IdBanco = "02"}

        Dim cuentaActual As New CuentaBancariaImport With {.IdBanco = "02"}
        Dim iCab As Integer = -1       ' fila de encabezado del bloque (FECHA,FECHA V.,...)
        Dim iSaldo As Integer = -1     ' fila de títulos de saldos de la cuenta actual

        ' Every line is scanned, and a later CUENTA row or header overwrites earlier values, which
        ' is how the last block wins. Fields that a later block does not repeat keep the earlier
        ' block's values.
        For i = 0 To lineas.Length - 1
            Dim f = TesoreriaCsv.SplitCsv(lineas(i))
            Dim t0 = TesoreriaCsv.Col(f, 0).ToUpperInvariant()

            If t0 = "CUENTA" Then
                ' CUENTA,"<número> - <titular>"
                Dim raw = TesoreriaCsv.Col(f, 1)
                Dim sep = raw.IndexOf(" - ")
                If sep > 0 Then
                    cuentaActual.Numero = raw.Substring(0, sep).Trim()
                    cuentaActual.Titular = raw.Substring(sep + 3).Trim()
                Else
                    cuentaActual.Numero = raw
                End If

            ElseIf t0 = "MONEDA" AndAlso TesoreriaCsv.Col(f, 1) <> "" AndAlso Not TesoreriaCsv.Col(f, 1).ToUpperInvariant().StartsWith("SALDO") Then
                ' MONEDA,"DOLARES AMERICANOS"
                cuentaActual.MonedaTexto = TesoreriaCsv.Col(f, 1)
                cuentaActual.IdMoneda = TesoreriaCsv.IdMonedaDe(cuentaActual.MonedaTexto)

            ElseIf t0 = "TIPO DE CUENTA" Then
                cuentaActual.Tipo = TesoreriaCsv.Col(f, 1)

            ElseIf t0 = "MONEDA" AndAlso TesoreriaCsv.Col(f, 1).ToUpperInvariant().StartsWith("SALDO") Then
                ' The first MONEDA branch excludes values starting with SALDO, so this row holds
                ' the balance titles and the values are on the next line.
                iSaldo = i

            ElseIf t0 = "FECHA" AndAlso lineas(i).ToUpperInvariant().Contains("MONTO") Then
                ' Cabecera del bloque de movimientos. Distinguimos entre los dos headers:
                '   "SALDO LIQUIDO,,,,SALDO NO DISPONIBLE,,,,SALDO CONTABLE"  ->  bloque de cuenta
                '   "FECHA,FECHA V.,...,MONTO,AGENCIA,...,SALDO"             ->  bloque de movimientos
                iCab = i
            End If
        Next

        If iSaldo >= 0 AndAlso iSaldo + 1 < lineas.Length Then
            ' The values come from columns 1 to 3 of the line after the titles. A quoted amount
            ' like "12,400.28" stays one field.
            Dim fS = TesoreriaCsv.SplitCsv(lineas(iSaldo + 1))
            ' fS -> ?,LIQUIDO,NO_DISP,CONTABLE,...
            cuentaActual.SaldoLiquido = TesoreriaCsv.ParseMonto(TesoreriaCsv.Col(fS, 1))
            cuentaActual.SaldoNoDisp = TesoreriaCsv.ParseMonto(TesoreriaCsv.Col(fS, 2))
            cuentaActual.SaldoContable = TesoreriaCsv.ParseMonto(TesoreriaCsv.Col(fS, 3))
        End If

        If iCab >= 0 Then
            Dim franjas = TesoreriaCsv.SplitCsv(lineas(iCab))
            ' Hay variantes del reporte con distinto orden de columnas y acentos que no siempre
            ' se leen bien. Resolvemos cada columna por el texto de la cabecera sin depender de los acentos.
            Dim iFecha = -1, iFechaV = -1, iDesc = -1, iMonto = -1, iSaldoCol = -1, iAgencia = -1
            Dim iNumero = -1, iNumeroEspecial = -1, iUsuario = -1, iReferencia = -1

            ' If a header text repeats, its last column wins. The checks run in order, so a column
            ' containing both DESCRIPCI and OPERACI becomes the description, and the
            ' StartsWith("N") catch-all only gets headers no earlier check took.
            For iHdr = 0 To franjas.Count - 1
                Dim u = franjas(iHdr).Trim().ToUpperInvariant()
                If u = "FECHA" Then
                    iFecha = iHdr
                ElseIf u.Contains("VALUTA") OrElse u.StartsWith("FECHA V") Then
                    iFechaV = iHdr
                ElseIf u.Contains("DESCRIPCI") Then
                    iDesc = iHdr
                ElseIf u = "MONTO" Then
                    iMonto = iHdr
                ElseIf u = "SALDO" Then
                    iSaldoCol = iHdr
                ElseIf u.Contains("AGENCIA") OrElse u.Contains("SUCURSAL") Then
                    iAgencia = iHdr
                ElseIf u.Contains("HORA") OrElse u = "UTC" Then
                    Continue For
                ElseIf u.Contains("USUARIO") Then
                    iUsuario = iHdr
                ElseIf u.Contains("REFERENCIA") Then
                    iReferencia = iHdr
                ElseIf u.Contains("OPERACI") AndAlso (u.Contains("MERO") OrElse u.Contains("NRO")) Then
                    iNumero = iHdr
                ElseIf u.Contains("OPERACI") OrElse u.StartsWith("N") Then
                    iNumeroEspecial = iHdr
                End If
            Next

            ' Without a FECHA column, the first column is read as the date.
            If iFecha < 0 Then iFecha = 0
            ' A column naming the operation number is preferred; otherwise any other OPERACI or
            ' N-prefixed column is used.
            If iNumero < 0 Then iNumero = iNumeroEspecial

            Dim saldoPrimero As Decimal? = Nothing

            For i = iCab + 1 To lineas.Length - 1
                ' The block ends at the first blank line, and lines after it are ignored even if
                ' they look like movements.
                If String.IsNullOrWhiteSpace(lineas(i)) Then Exit For

                Dim f = TesoreriaCsv.SplitCsv(lineas(i))
                Dim fecha = TesoreriaCsv.ParseFecha(TesoreriaCsv.Col(f, iFecha))
                ' A row without a valid date is skipped without ending the block.
                If Not fecha.HasValue Then Continue For

                Dim descripcion = TesoreriaCsv.Col(f, iDesc)
                If iReferencia >= 0 Then
                    Dim ref = TesoreriaCsv.Col(f, iReferencia)
                    If Not String.IsNullOrWhiteSpace(ref) Then
                        descripcion = (descripcion & " · " & ref).Trim()
                    End If
                End If

                Dim saldo As Decimal? = Nothing
                ' With a SALDO column, an empty cell parses to 0 rather than Nothing, so
                ' saldoPrimero takes the first row's value even when that cell is blank.
                If iSaldoCol >= 0 Then saldo = TesoreriaCsv.ParseMonto(TesoreriaCsv.Col(f, iSaldoCol))
                If Not saldoPrimero.HasValue AndAlso saldo.HasValue Then saldoPrimero = saldo

                r.Movimientos.Add(New MovimientoBancarioImport With {
                    .Fecha = fecha.Value,
                    .FechaValuta = TesoreriaCsv.ParseFecha(TesoreriaCsv.Col(f, iFechaV)),
                    .Descripcion = descripcion,
                    .Monto = TesoreriaCsv.ParseMonto(TesoreriaCsv.Col(f, iMonto)),
                    .Agencia = If(iAgencia >= 0, TesoreriaCsv.Col(f, iAgencia), ""),
                    .NroOperacion = If(iNumero >= 0, TesoreriaCsv.Col(f, iNumero), ""),
                    .UsuarioBanco = If(iUsuario >= 0, TesoreriaCsv.Col(f, iUsuario), ""),
                    .Saldo = saldo})
            Next

            ' Si no hubo bloque de saldos usamos el saldo de la primera fila
            If iSaldo < 0 AndAlso saldoPrimero.HasValue Then
                ' SaldoNoDisp stays 0 in this case.
                cuentaActual.SaldoContable = saldoPrimero.Value
                cuentaActual.SaldoLiquido = saldoPrimero.Value
            End If
        End If

        r.Cuenta = cuentaActual
        ' Success requires an account number, so a file with movements but no CUENTA row fails.
        r.Exitoso = Not String.IsNullOrWhiteSpace(cuentaActual.Numero)
        r.Mensaje = If(r.Exitoso, $"Estado de cuenta BCP leído: {r.Movimientos.Count} movimientos.", "No se pudo leer la cuenta del archivo.")
        Return r
    End Function

End Class
