' Imports one bank file: it reads the lines as Windows-1252, hands them to the first registered
' parser whose Detecta accepts them, and stores the parsed result through TesoreriaRepo. Storage
' runs in a fixed order because each step needs the previous one's result: the account upsert
' yields the id for the lot, and the lot is needed to insert movements and update its counters.
' Any exception along the way is logged and returned as a failed result rather than thrown.
Imports System.Text

''' <summary>
''' Punto de entrada: recibe un archivo y lo procesa con el parser que lo reconoce.
''' Para agregar otro banco: crea su clase ITesoreriaParser y agrégala a Parsers.
''' </summary>
Public NotInheritable Class TesoreriaImporter

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Order matters: the first parser whose Detecta returns True handles the file.
    ''' </summary>
    Public Shared ReadOnly Parsers As New List(Of ITesoreriaParser) From {
        New BcpParser()
    }

    Public Shared Function ImportarArchivo(ByVal ruta As String, ByVal usuario As String) As ResultadoImport
        Try
            If Not IO.File.Exists(ruta) Then
                Return New ResultadoImport With {.Mensaje = "El archivo no existe."}
            End If

            ' Leemos con Windows-1252 para conservar los caracteres propios del español
            Dim lineas = IO.File.ReadAllLines(ruta, Encoding.GetEncoding(1252))
            If lineas.Length = 0 Then
                Return New ResultadoImport With {.Mensaje = "El archivo está vacío."}
            End If

            Dim parser = Parsers.FirstOrDefault(Function(p) p.Detecta(lineas))
            If parser Is Nothing Then
                Return New ResultadoImport With {.Mensaje = "Formato no reconocido. Bancos soportados: " & String.Join(", ", Parsers.Select(Function(p) p.Nombre))}
            End If

            Dim r = parser.Parsear(lineas)
            ' A parser failure is returned with its own message, and nothing is written.
            If Not r.Exitoso OrElse r.Cuenta Is Nothing Then Return r

            Dim idCuenta = TesoreriaRepo.UpsertCuenta(r.Cuenta)
            Dim lote = TesoreriaRepo.CrearLote(idCuenta, r.IdBanco, r.Formato,
                                              IO.Path.GetFileName(ruta), usuario, r.Movimientos)

            ' A file with no movements still gets a lot, but its counters are left as created.
            If r.Movimientos.Count > 0 Then
                Dim conteo = TesoreriaRepo.InsertarMovimientos(idCuenta, r.Movimientos, lote)
                r.Nuevos = conteo.Item1
                r.Duplicados = conteo.Item2
                TesoreriaRepo.ActualizarContadoresLote(lote, r.Movimientos.Count, r.Nuevos, r.Duplicados)
            End If

            ' Replaces the parser's message; the balance shown is SaldoContable formatted with two
            ' decimals.
            r.Mensaje = $"{parser.Nombre} · cuenta {r.Cuenta.Numero}: {r.Nuevos} movimientos nuevos, " &
                        $"{r.Duplicados} ya existían. Saldo {r.Cuenta.MonedaTexto} {r.Cuenta.SaldoContable:N2}."
            Return r
        Catch ex As Exception
            EventLogHelper.LogError("Tesorería: error importando archivo", ex, ruta)
            Return New ResultadoImport With {.Mensaje = "Error al importar: " & ex.Message}
        End Try
    End Function

End Class
