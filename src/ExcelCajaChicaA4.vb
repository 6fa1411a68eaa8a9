' Builds a one-sheet A4 Excel settlement report for a single petty-cash box. ExcelCajaChicaA4Gen
' reads the company row, the box header, its currency, the assignments and the expense lines into
' a DatosLiquidacion. It then chooses an output path, and ConstruirHoja lays the sheet out from
' top to bottom using a running row counter. XlsxWriter.GuardarXlsx writes the file. Every styling
' helper ends up in Estilo, which hands a mutation lambda to XlsxHoja.Modificar for a cell range,
' and the shared colour fields and FormatoMonto give all sections the same look.
Imports System.IO

Module ExcelCajaChicaA4
    ''' <summary>
    ''' Applied to every money cell, so a value of 1234.5 is shown as 1,234.50.
    ''' </summary>
    Const FormatoMonto As String = "#,##0.00"
    ''' <summary>
    ''' Palette shared by all sections: _colorSaldoBg and _colorSaldoTxt mark the carried-over
    ''' balance row, _colorVerde and _colorRojo colour the balance card by sign, and _colorTotalBg
    ''' fills the total rows.
    ''' </summary>
    Private ReadOnly _colorTexto As Color = Color.FromArgb(38, 50, 56)
    Private ReadOnly _colorTextoSec As Color = Color.FromArgb(96, 125, 139)
    Private ReadOnly _colorCabFondo As Color = Color.FromArgb(55, 71, 79)
    Private ReadOnly _colorBanding As Color = Color.FromArgb(247, 249, 250)
    Private ReadOnly _colorLinea As Color = Color.FromArgb(207, 216, 220)
    Private ReadOnly _colorSaldoBg As Color = Color.FromArgb(253, 246, 227)
    Private ReadOnly _colorSaldoTxt As Color = Color.FromArgb(133, 89, 7)
    Private ReadOnly _colorVerde As Color = Color.FromArgb(46, 125, 50)
    Private ReadOnly _colorRojo As Color = Color.FromArgb(183, 28, 28)
    Private ReadOnly _colorTotalBg As Color = Color.FromArgb(236, 239, 241)

    ''' <summary>
    ''' Returns whatever GuardarXlsx returns for the chosen path, and throws when the box is not
    ''' found exactly once. The header must be read before CargarAsignaciones because that call
    ''' needs the gestor.
    ''' </summary>
    Public Function ExcelCajaChicaA4Gen(ByVal idCaja As Integer) As String
        Dim d As New DatosLiquidacion
        Dim ds As DataSet = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")
        ' Company fields are filled only when TBL_EMPRESA has exactly one row, and they are read
        ' by column position (0, 1, 2, 3 and 6). Otherwise they keep the empty-string defaults of
        ' DatosLiquidacion.
        If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count = 1 Then
            d.NomEmpresa = ds.Tables(0).Rows(0)(1).ToString
            d.RucEmpresa = "R.U.C. " + ds.Tables(0).Rows(0)(0).ToString
            d.DirEmpresa = ds.Tables(0).Rows(0)(2).ToString + " " + ds.Tables(0).Rows(0)(3).ToString
            d.TelEmpresa = ds.Tables(0).Rows(0)(6).ToString
        End If
        If ds IsNot Nothing Then
            ds.Dispose()
        End If

        ' Stays 0 when the estado column is null, and that 0 is what gets passed to NombreEstado.
        Dim estado As Integer = 0
        ds = BDTools.CargaDS("SELECT Fecha, id_moneda, Gestor, Motivo, estado, MontoEntregado, MontoGastado, SaldoaDevolver FROM tbl_cajachicah WHERE id=" + idCaja.ToString)
        ' A missing or duplicated header row stops the export before any file is chosen or
        ' written.
        If ds Is Nothing OrElse ds.Tables(0).Rows.Count <> 1 Then Throw New Exception("No se encontró la caja chica #" + idCaja.ToString)
        Dim r As DataRow = ds.Tables(0).Rows(0)
        ' Null columns leave the class defaults in place: today's date and zero amounts.
        If Not IsDBNull(r.Item("Fecha")) Then d.Fecha = Convert.ToDateTime(r.Item("Fecha"))
        d.Gestor = r.Item("Gestor").ToString
        d.Motivo = r.Item("Motivo").ToString
        If Not IsDBNull(r.Item("estado")) Then estado = Convert.ToInt32(r.Item("estado"))
        If Not IsDBNull(r.Item("MontoEntregado")) Then d.MontoEntregado = Convert.ToDecimal(r.Item("MontoEntregado"))
        If Not IsDBNull(r.Item("MontoGastado")) Then d.MontoGastado = Convert.ToDecimal(r.Item("MontoGastado"))
        If Not IsDBNull(r.Item("SaldoaDevolver")) Then d.SaldoaDevolver = Convert.ToDecimal(r.Item("SaldoaDevolver"))

        ' If the currency lookup does not return exactly one row, the report keeps the "SOLES" and
        ' "S/" defaults.
        Dim mds As DataSet = BDTools.CargaDS("SELECT descripcion, simbolo FROM tbl_monedas WHERE id=" & r.Item("id_moneda"))
        If mds IsNot Nothing AndAlso mds.Tables(0).Rows.Count = 1 Then
            d.DescMoneda = mds.Tables(0).Rows(0)(0).ToString
            d.MonSim = mds.Tables(0).Rows(0)(1).ToString
        End If
        If mds IsNot Nothing Then mds.Dispose()

        ' Disposed only here because r, the header row, is still read for id_moneda in the
        ' currency query above.
        ds.Dispose()

        ' Pads to four digits, so 7 becomes "0007", while 12345 stays "12345". The same string
        ' appears in the title and in the file name.
        d.NumeroDocumento = idCaja.ToString.PadLeft(4, "0"c)
        d.EstadoTxt = CajaChicaEstados.NombreEstado(estado)
        d.Asignaciones = CargarAsignaciones(idCaja, d.Gestor)
        d.Detalle = CargarDetalle(idCaja)
        ' Taken once here and printed in the footer, so the sheet shows when its data was read.
        d.GeneradoEl = Now.ToString("dd/MM/yyyy HH:mm")

        ' The parts are joined by plain concatenation, so any directory separator must already be
        ' at the end of RutaEnviadosCliente.
        Dim f As String = Declaraciones.RutaEnviadosCliente + Declaraciones.RucdeEmpresa + "-CCXLSX-" + d.NumeroDocumento + ".xlsx"
        ' An existing file that can be opened exclusively is overwritten. If that open raises an
        ' IOException, the name gets a time suffix instead, such as "-0007-143005.xlsx" at
        ' 14:30:05. Other exception types pass through.
        If File.Exists(f) Then
            Try
                Using fs = New FileStream(f, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                End Using
            Catch ex As IOException
                f = Declaraciones.RutaEnviadosCliente + Declaraciones.RucdeEmpresa + "-CCXLSX-" + d.NumeroDocumento + "-" + Now.ToString("HHmmss") + ".xlsx"
            End Try
        End If

        Dim hoja As XlsxHoja = ConstruirHoja(d)
        Return XlsxWriter.GuardarXlsx(f, New List(Of XlsxHoja) From {hoja})
    End Function

    ' Construye la hoja XlsxHoja con el layout A4 de la liquidación.
    Friend Function ConstruirHoja(d As DatosLiquidacion) As XlsxHoja
        ' Gridlines are hidden, so the borders and fills below are the only visible lines on the
        ' printed A4 page.
        Dim hoja As New XlsxHoja("Liquidación") With {.MostrarCuadricula = False}
        hoja.ConfigurarImpresionA4(True)

        ' --- Anchos de columna (9 columnas útiles 1..9) ---
        Dim anchos() As Double = {6, 22, 18, 36, 18, 14, 18, 36, 14}
        ' c + 1 turns the zero-based array index into the one-based column number that every
        ' XlsxHoja call uses.
        For c = 0 To anchos.Length - 1 : hoja.AnchoColumna(c + 1, anchos(c)) : Next

        ' Next free row, one-based. Each section advances it, and increments of 2 or 3 leave blank
        ' spacer rows.
        Dim f As Integer = 1

        ' --- Cabecera empresa ---
        hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, d.NomEmpresa)
        ' Font settings go only on column 1, the anchor cell of the merged range, while borders
        ' are applied across all nine columns.
        Estilo(hoja, f, 1, f, 1, Sub(e)
                                     e.Tamano = 14 : e.Negrita = True : e.ColorTexto = _colorTexto
                                 End Sub)
        f += 1
        hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, d.RucEmpresa)
        EstiloSec(hoja, f, 1, f, 1) : f += 1
        hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, d.DirEmpresa)
        EstiloSec(hoja, f, 1, f, 1) : f += 1
        ' When no phone is set the row is skipped and everything below moves up one row.
        ' TelEmpresa is never Nothing because of its class default.
        If d.TelEmpresa.Trim.Length > 0 Then
            hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, "Tel.: " & d.TelEmpresa)
            EstiloSec(hoja, f, 1, f, 1) : f += 1
        End If
        ' The medium rule sits at the bottom of the empty row after the company block, and then
        ' one more blank row comes before the title.
        Estilo(hoja, f, 1, f, 9, Sub(e) e.PonerBorde(XlsxLado.Inferior, XlsxBorde.Medio, _colorTexto)) : f += 2

        ' --- Título ---
        hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, "LIQUIDACIÓN DE CAJA CHICA")
        Estilo(hoja, f, 1, f, 1, Sub(e)
                                     e.Tamano = 16 : e.Negrita = True : e.ColorTexto = _colorTexto
                                 End Sub)
        f += 1
        hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, "N° " & d.NumeroDocumento)
        Estilo(hoja, f, 1, f, 1, Sub(e)
                                     e.Tamano = 11 : e.ColorTexto = _colorTextoSec
                                 End Sub)
        f += 2

        ' --- Datos ---
        f = AgregarDato(hoja, f, "FECHA", d.Fecha.ToString("dd/MM/yyyy"), "MONEDA", d.DescMoneda.ToUpper)
        f = AgregarDato(hoja, f, "GESTOR", d.Gestor.ToUpper, "ESTADO", d.EstadoTxt)
        ' Motivo gets a single value cell merged across columns 2 to 9, instead of the two label
        ' and value pairs used in the rows above.
        hoja.PonerValor(f, 1, "MOTIVO") : EstiloEtiqueta(hoja, f, 1, f, 1)
        hoja.Combinar(f, 2, f, 9) : hoja.PonerValor(f, 2, d.Motivo.ToUpper) : EstiloValor(hoja, f, 2, f, 2)
        f += 2

        ' --- Resumen ---
        hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, "RESUMEN")
        Estilo(hoja, f, 1, f, 1, Sub(e)
                                     e.Negrita = True : e.Tamano = 9 : e.ColorTexto = _colorTextoSec
                                 End Sub)
        f += 1

        ' Each entry holds a label, an amount and a value colour. The balance is red only when it
        ' is negative, so -15.00 is red while 0.00 and 20.00 are green.
        Dim cols3 As (String, Decimal, System.Drawing.Color)() = {
            ("ENTREGADO (" & d.MonSim & ")", d.MontoEntregado, _colorTexto),
            ("GASTADO (" & d.MonSim & ")", d.MontoGastado, _colorTexto),
            ("SALDO A DEVOLVER (" & d.MonSim & ")", d.SaldoaDevolver, If(d.SaldoaDevolver < 0, _colorRojo, _colorVerde))}
        Dim filaCardIni As Integer = f
        ' Each card puts its label merged over columns 1 to 3 and its amount in column 4. The
        ' banding fill applies only when c is 1, the GASTADO row.
        For c = 0 To cols3.Length - 1
            Dim col As System.Drawing.Color = cols3(c).Item3
            hoja.Combinar(f, 1, f, 3) : hoja.PonerValor(f, 1, cols3(c).Item1)
            Estilo(hoja, f, 1, f, 1, Sub(e)
                                         e.Negrita = True : e.Tamano = 10 : e.ColorTexto = _colorTextoSec : e.AlinV = XlsxAlinV.Centro
                                     End Sub)
            hoja.PonerValor(f, 4, cols3(c).Item2)
            Estilo(hoja, f, 4, f, 4, Sub(e)
                                         e.Negrita = True : e.Tamano = 12
                                         e.ColorTexto = col
                                         e.FormatoNumero = FormatoMonto : e.AlinH = XlsxAlinH.Derecha : e.AlinV = XlsxAlinV.Centro
                                     End Sub)
            hoja.AltoFila(f, 22)
            If c Mod 2 = 1 Then Estilo(hoja, f, 1, f, 4, Sub(e) e.ColorFondo = _colorBanding)
            Estilo(hoja, f, 1, f, 4, Sub(e) e.PonerBorde(XlsxLado.Inferior, XlsxBorde.Fino, _colorLinea))
            f += 1
        Next
        ' Drawn after the loop using the remembered first row, so the top rule spans the first
        ' card's four columns.
        Estilo(hoja, filaCardIni, 1, filaCardIni, 4, Sub(e) e.PonerBorde(XlsxLado.Superior, XlsxBorde.Medio, _colorTexto))
        f += 1

        ' --- Asignaciones ---
        Dim totalAsig As Decimal = 0D
        ' The whole section, with its header and total row, is left out when there are no
        ' assignments.
        If d.Asignaciones.Count > 0 Then
            hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, "ASIGNACIONES E INCREMENTOS")
            Estilo(hoja, f, 1, f, 1, Sub(e)
                                         e.Negrita = True : e.Tamano = 9 : e.ColorTexto = _colorTextoSec
                                     End Sub)
            f += 1
            CeldaHeader(hoja, f, 1, "FECHA")
            CeldaHeader(hoja, f, 2, "TIPO")
            hoja.Combinar(f, 3, f, 7) : CeldaHeader(hoja, f, 3, "DESCRIPCIÓN")
            CeldaHeader(hoja, f, 8, "USUARIO")
            CeldaHeader(hoja, f, 9, "MONTO (" & d.MonSim & ")", True)
            f += 1
            Dim ia As Integer = 0
            For Each row In d.Asignaciones
                ia += 1 : totalAsig += row.Monto
                ' Matches the exact Tipo text that CargarAsignaciones gives its synthetic row.
                Dim esSaldo As Boolean = (row.Tipo = "Saldo anterior")
                hoja.PonerValor(f, 1, row.Fecha) : hoja.PonerValor(f, 2, row.Tipo)
                hoja.Combinar(f, 3, f, 7) : hoja.PonerValor(f, 3, row.Descripcion)
                hoja.PonerValor(f, 8, row.Usuario) : hoja.PonerValor(f, 9, row.Monto)
                Estilo(hoja, f, 9, f, 9, Sub(e)
                                             e.FormatoNumero = FormatoMonto : e.AlinH = XlsxAlinH.Derecha
                                         End Sub)
                ' The carried-over row always uses the balance colours. Other rows alternate by
                ' ia, so with that row first (ia = 1) the next row (ia = 2) is banded and the one
                ' after is white.
                Dim bgF As System.Drawing.Color = If(esSaldo, _colorSaldoBg, If(ia Mod 2 = 0, _colorBanding, System.Drawing.Color.White))
                Dim txF As System.Drawing.Color = If(esSaldo, _colorSaldoTxt, _colorTexto)
                Estilo(hoja, f, 1, f, 9, Sub(e)
                                             e.ColorFondo = bgF : e.Tamano = 9 : e.ColorTexto = txF
                                         End Sub)
                ' In a single-line If, both colon-separated Estilo calls run only when esSaldo is
                ' true.
                If esSaldo Then Estilo(hoja, f, 2, f, 2, Sub(e) e.Negrita = True) : Estilo(hoja, f, 9, f, 9, Sub(e) e.Negrita = True)
                f += 1
            Next
            ' The label is merged over columns 1 to 8 and right-aligned, so it sits beside the
            ' amount in column 9.
            hoja.Combinar(f, 1, f, 8) : hoja.PonerValor(f, 1, "TOTAL (" & d.MonSim & ")") : hoja.PonerValor(f, 9, totalAsig)
            EstiloFilaTotal(hoja, f, 1, f, 9)
            Estilo(hoja, f, 1, f, 1, Sub(e) e.AlinH = XlsxAlinH.Derecha)
            Estilo(hoja, f, 9, f, 9, Sub(e) e.FormatoNumero = FormatoMonto)
            f += 2
        End If

        ' --- Detalle de gastos ---
        Dim totalDet As Decimal = 0D
        hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, "DETALLE DE GASTOS")
        Estilo(hoja, f, 1, f, 1, Sub(e)
                                     e.Negrita = True : e.Tamano = 9 : e.ColorTexto = _colorTextoSec
                                 End Sub)
        f += 1
        CeldaHeader(hoja, f, 1, "#")
        CeldaHeader(hoja, f, 2, "TIPO DOC.")
        CeldaHeader(hoja, f, 3, "N° DOCUMENTO")
        CeldaHeader(hoja, f, 4, "PROVEEDOR")
        CeldaHeader(hoja, f, 5, "C. COSTO")
        CeldaHeader(hoja, f, 6, "FEC. OP.")
        CeldaHeader(hoja, f, 7, "REFERENCIA")
        CeldaHeader(hoja, f, 8, "DESCRIPCIÓN")
        CeldaHeader(hoja, f, 9, "MONTO (" & d.MonSim & ")", True)
        f += 1
        Dim idx As Integer = 0
        ' With no lines, a placeholder row is written and the total below prints 0.00.
        If d.Detalle.Count > 0 Then
            For Each row In d.Detalle
                idx += 1 : totalDet += row.Monto
                ' Column 1 shows the running position idx, starting at 1, and not the stored seq.
                hoja.PonerValor(f, 1, idx) : Estilo(hoja, f, 1, f, 1, Sub(e) e.AlinH = XlsxAlinH.Centro)
                hoja.PonerValor(f, 2, row.Tipo)
                hoja.PonerValor(f, 3, row.Documento)
                hoja.PonerValor(f, 4, row.Proveedor)
                hoja.PonerValor(f, 5, row.Ceco)
                hoja.PonerValor(f, 6, row.FechaOperacion) : Estilo(hoja, f, 6, f, 6, Sub(e) e.AlinH = XlsxAlinH.Centro)
                hoja.PonerValor(f, 7, row.Referencia)
                hoja.PonerValor(f, 8, row.Descripcion)
                hoja.PonerValor(f, 9, row.Monto) : Estilo(hoja, f, 9, f, 9, Sub(e)
                                                                                e.FormatoNumero = FormatoMonto : e.AlinH = XlsxAlinH.Derecha
                                                                            End Sub)
                ' Even positions are banded, so rows 2, 4, 6 get the fill and odd rows stay white.
                Dim bgD As System.Drawing.Color = If(idx Mod 2 = 0, _colorBanding, System.Drawing.Color.White)
                ' Text wrapping with top alignment keeps long provider or description text inside
                ' its column.
                Estilo(hoja, f, 1, f, 9, Sub(e)
                                             e.ColorFondo = bgD : e.Tamano = 9 : e.ColorTexto = _colorTexto : e.Ajustar = True : e.AlinV = XlsxAlinV.Arriba
                                         End Sub)
                f += 1
            Next
        Else
            hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, "Sin documentos de detalle.")
            Estilo(hoja, f, 1, f, 1, Sub(e) e.AlinH = XlsxAlinH.Centro)
            EstiloSec(hoja, f, 1, f, 1) : f += 1
        End If
        hoja.Combinar(f, 1, f, 8) : hoja.PonerValor(f, 1, "TOTAL (" & d.MonSim & ")") : hoja.PonerValor(f, 9, totalDet)
        EstiloFilaTotal(hoja, f, 1, f, 9)
        Estilo(hoja, f, 1, f, 1, Sub(e) e.AlinH = XlsxAlinH.Derecha)
        Estilo(hoja, f, 9, f, 9, Sub(e) e.FormatoNumero = FormatoMonto)
        ' Leaves two blank rows before the signature lines.
        f += 3

        ' --- Firmas ---
        hoja.Combinar(f, 1, f, 4) : hoja.Combinar(f, 6, f, 9)
        hoja.PonerValor(f, 1, "_____________________________") : hoja.PonerValor(f, 6, "_____________________________")
        Estilo(hoja, f, 1, f, 1, Sub(e) e.AlinH = XlsxAlinH.Centro)
        Estilo(hoja, f, 6, f, 6, Sub(e) e.AlinH = XlsxAlinH.Centro)
        f += 1
        hoja.Combinar(f, 1, f, 4) : hoja.Combinar(f, 6, f, 9)
        hoja.PonerValor(f, 1, "RENDIDO POR (GESTOR)") : hoja.PonerValor(f, 6, "APROBADO POR")
        ' Applies the same caption style to the anchor cell of each signature block.
        For Each c In {1, 6}
            Estilo(hoja, f, c, f, c, Sub(e)
                                         e.AlinH = XlsxAlinH.Centro : e.Negrita = True : e.Tamano = 7
                                         e.ColorTexto = _colorTextoSec
                                     End Sub)
        Next
        f += 2

        ' --- Pie ---
        hoja.Combinar(f, 1, f, 9) : hoja.PonerValor(f, 1, "Generado el " & d.GeneradoEl & " — RalraLio")
        Estilo(hoja, f, 1, f, 1, Sub(e)
                                     e.Tamano = 7 : e.ColorTexto = _colorTextoSec : e.AlinH = XlsxAlinH.Centro
                                 End Sub)

        Return hoja
    End Function

    ' Aplica un cambio de estilo a un rango
    Private Sub Estilo(ws As XlsxHoja, f1 As Integer, c1 As Integer, f2 As Integer, c2 As Integer, cambio As Action(Of XlsxEstilo))
        ws.Modificar(f1, c1, f2, c2, cambio)
    End Sub

    ' Inserta dos pares etiqueta-valor en una fila, con estilos
    Private Function AgregarDato(ws As XlsxHoja, fila As Integer, lbl1 As String, val1 As String, lbl2 As String, val2 As String) As Integer
        ws.PonerValor(fila, 1, lbl1) : ws.PonerValor(fila, 5, lbl2)
        EstiloEtiqueta(ws, fila, 1, fila, 1)
        EstiloEtiqueta(ws, fila, 5, fila, 5)
        ws.Combinar(fila, 2, fila, 4) : ws.PonerValor(fila, 2, val1) : EstiloValor(ws, fila, 2, fila, 4)
        ws.Combinar(fila, 6, fila, 9) : ws.PonerValor(fila, 6, val2) : EstiloValor(ws, fila, 6, fila, 9)
        Return fila + 1
    End Function

    Private Sub EstiloEtiqueta(ws As XlsxHoja, f1 As Integer, c1 As Integer, f2 As Integer, c2 As Integer)
        Estilo(ws, f1, c1, f2, c2, Sub(e)
                                       e.Negrita = True : e.Tamano = 7 : e.ColorTexto = _colorTextoSec
                                   End Sub)
    End Sub
    ''' <summary>
    ''' The bottom border covers only the columns passed in: the whole merged range in AgregarDato,
    ''' but only column 2 in the Motivo row.
    ''' </summary>
    Private Sub EstiloValor(ws As XlsxHoja, f1 As Integer, c1 As Integer, f2 As Integer, c2 As Integer)
        Estilo(ws, f1, c1, f2, c2, Sub(e)
                                       e.Tamano = 9 : e.ColorTexto = _colorTexto
                                       e.PonerBorde(XlsxLado.Inferior, XlsxBorde.Fino, _colorLinea)
                                   End Sub)
    End Sub
    Private Sub EstiloSec(ws As XlsxHoja, f1 As Integer, c1 As Integer, f2 As Integer, c2 As Integer)
        Estilo(ws, f1, c1, f2, c2, Sub(e)
                                       e.Tamano = 8 : e.ColorTexto = _colorTextoSec
                                   End Sub)
    End Sub
    ''' <summary>
    ''' Amount headers are right-aligned when esRight is set, and others are centred. The row height
    ''' is reset to 22 on every call, so repeated calls on the same row give the same result.
    ''' </summary>
    Private Sub CeldaHeader(ws As XlsxHoja, fila As Integer, col As Integer, texto As String, Optional esRight As Boolean = False)
        ws.PonerValor(fila, col, texto)
        Estilo(ws, fila, col, fila, col, Sub(e)
                                             e.Negrita = True : e.Tamano = 8
                                             e.ColorTexto = System.Drawing.Color.White
                                             e.ColorFondo = _colorCabFondo
                                             e.AlinH = If(esRight, XlsxAlinH.Derecha, XlsxAlinH.Centro)
                                             e.AlinV = XlsxAlinV.Centro
                                         End Sub)
        ws.AltoFila(fila, 22)
    End Sub
    ''' <summary>
    ''' Total rows get bold size-10 text on a grey fill with a medium top rule separating them from
    ''' the data rows.
    ''' </summary>
    Private Sub EstiloFilaTotal(ws As XlsxHoja, f1 As Integer, c1 As Integer, f2 As Integer, c2 As Integer)
        Estilo(ws, f1, c1, f2, c2, Sub(e)
                                       e.Negrita = True : e.Tamano = 10
                                       e.ColorTexto = _colorTexto
                                       e.ColorFondo = _colorTotalBg
                                       e.PonerBorde(XlsxLado.Superior, XlsxBorde.Medio, _colorLinea)
                                   End Sub)
    End Sub

    ' --- Carga de datos ---

    Private Function CargarDetalle(ByVal idCaja As Integer) As List(Of DetRow)
        ' A null DataSet throws, while zero rows return an empty list that ConstruirHoja turns
        ' into the placeholder row.
        Dim lista As New List(Of DetRow)
        ' tbl_cajachicad.tipdoc se resuelve contra tbl_tipcomp: si no resuelve,
        ' se muestra el valor tal cual.
        Dim sql As String = "SELECT d.seq, COALESCE(t.Descripcion, d.tipdoc) AS tipo, d.documento, d.proveedor, d.ceco, " &
                            "       d.fecha_operacion, d.referencia, d.descripcion, d.monto " &
                            "FROM tbl_cajachicad d " &
                            "LEFT JOIN tbl_tipcomp t ON t.id = d.tipdoc AND t.facturacion IN (0,1) " &
                            "WHERE d.id=" + idCaja.ToString + " ORDER BY d.seq"
        Dim ds As DataSet = BDTools.CargaDS(sql)
        If ds Is Nothing Then Throw New Exception("No se pudo leer el detalle de la caja chica #" & idCaja)
        If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
            For Each r In ds.Tables(0).Rows
                lista.Add(New DetRow With {
                    .Tipo = r("tipo").ToString,
                    .Documento = r("documento").ToString,
                    .Proveedor = r("proveedor").ToString,
                    .Ceco = r("ceco").ToString,
                    .FechaOperacion = If(IsDBNull(r("fecha_operacion")), "", Format(Convert.ToDateTime(r("fecha_operacion")), "dd/MM/yyyy")),
                    .Referencia = If(IsDBNull(r("referencia")), "", r("referencia").ToString),
                    .Descripcion = r("descripcion").ToString,
                    .Monto = If(IsDBNull(r("monto")), 0D, Convert.ToDecimal(r("monto")))})
            Next
        End If
        Return lista
    End Function

    ''' <summary>Devuelve la traza de asignaciones/incrementos de la liquidación
    ''' (fila sintética "Saldo anterior" + tbl_cajachica_asignaciones).</summary>
    Private Function CargarAsignaciones(ByVal idCaja As Integer, ByVal gestor As String) As List(Of AsigRow)
        ' The list returned holds the synthetic carried-over row first, when there is one,
        ' followed by the stored rows in date order.
        Dim lista As New List(Of AsigRow)
        Try
            Dim g As String
            If Not String.IsNullOrWhiteSpace(gestor) Then
                ' Doubling apostrophes lets the name sit inside the quoted SQL literal, so a name
                ' containing ' is sent with ''.
                g = gestor.Replace("'", "''")
                ' Sums SaldoaDevolver over this gestor's other boxes with estado 3. IFNULL turns
                ' the empty sum into 0 when no boxes match.
                Dim ds0 As DataSet = BDTools.CargaDS("SELECT IFNULL(SUM(SaldoaDevolver),0) AS saldo, COUNT(*) AS cuenta " +
                    "FROM tbl_cajachicah WHERE Gestor='" & g & "' AND estado=3 AND id <> " + idCaja.ToString)
                If ds0 IsNot Nothing AndAlso ds0.Tables(0).Rows.Count = 1 Then
                    Dim saldo As Decimal = If(IsDBNull(ds0.Tables(0).Rows(0)("saldo")), 0D, Convert.ToDecimal(ds0.Tables(0).Rows(0)("saldo")))
                    Dim cant As Integer = If(IsDBNull(ds0.Tables(0).Rows(0)("cuenta")), 0, Convert.ToInt32(ds0.Tables(0).Rows(0)("cuenta")))
                    ' A row is added when the sum is non-zero or at least one box matched, so two
                    ' boxes netting 0 still show a 0.00 row. An exception anywhere in this first
                    ' block leaves the list without that row, and loading continues.
                    If saldo <> 0D OrElse cant > 0 Then
                        lista.Add(New AsigRow With {.Tipo = "Saldo anterior", .Fecha = "—",
                            .Descripcion = String.Format("Arrastrado de {0} caja(s) cerrada(s) del gestor", cant), .Usuario = "—", .Monto = saldo})
                    End If
                End If
            End If
        Catch
        End Try
        ' A failure here is passed to the caller, so the export is not written without its
        ' assignments.
        Try
            ' Runs before the query reads tbl_cajachica_asignaciones.
            CajaChicaOrigen.AsegurarEsquemaAsignaciones()
            ' Rows linked to another box through id_cajah get " (caja nro <serie>)" added to their
            ' type. Ordering by fecha, then id, keeps rows with equal timestamps in a fixed order.
            Dim dsa As DataSet = BDTools.CargaDS("SELECT fecha, monto, CASE WHEN id_cajah IS NULL THEN tipo " +
                "ELSE CONCAT(tipo, ' (caja nro ', caja_serie, ')') END AS tipo, descripcion, usuario " +
                "FROM tbl_cajachica_asignaciones WHERE id_caja=" + idCaja.ToString + " ORDER BY fecha, id")
            If dsa Is Nothing Then Throw New Exception("No se pudieron leer las asignaciones de la caja chica #" & idCaja)
            If dsa IsNot Nothing AndAlso dsa.Tables.Count > 0 Then
                For Each ra As DataRow In dsa.Tables(0).Rows
                    lista.Add(New AsigRow With {
                        .Tipo = If(IsDBNull(ra("tipo")), "", ra("tipo").ToString),
                        .Fecha = If(IsDBNull(ra("fecha")), "", Format(Convert.ToDateTime(ra("fecha")), "dd/MM/yyyy HH:mm")),
                        .Descripcion = If(IsDBNull(ra("descripcion")), "", ra("descripcion").ToString),
                        .Usuario = If(IsDBNull(ra("usuario")), "", ra("usuario").ToString),
                        .Monto = If(IsDBNull(ra("monto")), 0D, Convert.ToDecimal(ra("monto")))})
                Next
            End If
        Catch
            ' The bare Throw rethrows the same exception with its original stack trace.
            Throw
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Every field except Monto holds display text that has already been formatted, with "—" or ""
    ''' standing for missing values.
    ''' </summary>
    Friend Structure AsigRow
        Public Tipo As String, Fecha As String, Descripcion As String, Usuario As String, Monto As Decimal
    End Structure

    ''' <summary>
    ''' Like AsigRow, every field except Monto is display text formatted in CargarDetalle.
    ''' </summary>
    Friend Structure DetRow
        Public Tipo As String, Documento As String, Proveedor As String, Ceco As String
        Public FechaOperacion As String, Referencia As String, Descripcion As String, Monto As Decimal
    End Structure

    ''' <summary>
    ''' The field defaults are what the report shows whenever a lookup finds no data: empty company
    ''' text, today's date, soles currency and zero amounts.
    ''' </summary>
    Friend Class DatosLiquidacion
        Public NomEmpresa As String = ""
        Public RucEmpresa As String = ""
        Public DirEmpresa As String = ""
        Public TelEmpresa As String = ""
        Public Fecha As Date = Now.Date
        Public Gestor As String = ""
        Public Motivo As String = ""
        Public EstadoTxt As String = ""
        Public DescMoneda As String = "SOLES"
        Public MonSim As String = "S/"
        Public NumeroDocumento As String = ""
        Public MontoEntregado As Decimal
        Public MontoGastado As Decimal
        Public SaldoaDevolver As Decimal
        Public Asignaciones As New List(Of AsigRow)
        Public Detalle As New List(Of DetRow)
        Public GeneradoEl As String = ""
    End Class

End Module
