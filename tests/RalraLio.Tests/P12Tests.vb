Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' P12, impresión, reportes y mensajería: el comprobante impreso en A4 y en ticket de 80 mm, la
''' cola de impresión, las comisiones, la cobranza por vendedor y los avisos por correo y WhatsApp,
''' por las clases de la parte; luego las reglas y los errores en que se apoyan.
''' </summary>
<Collection("DB")>
Public Class P12Tests
    Private Shared ReadOnly Asm As Assembly = GetType(PDFComisiones).Assembly
    Private Shared _n As Integer = 0

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-PE")
        TestDb.ConectarEmpresa()
        BDTools._usuarioLogueado = "admin"
        Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    Private Shared Function Sql(q As String, ParamArray p As MySqlParameter()) As Object
        Return DatabaseHelper.ExecuteScalar(q, p)
    End Function

    Private Shared Function Par(n As String, v As Object) As MySqlParameter
        Return New MySqlParameter(n, v)
    End Function

    Private Shared Function Nuevo() As Integer
        _n += 1
        Return CInt(Now.TimeOfDay.TotalSeconds Mod 80000) * 10 + _n
    End Function

    Private Shared Function Carpeta(nombre As String) As String
        Dim d = Path.Combine(Path.GetTempPath(), "p12_" & nombre)
        If Directory.Exists(d) Then Directory.Delete(d, True)
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Texto de un PDF leído con pdftotext (-layout), como lo leería quien lo recibe.</summary>
    Private Shared Function TextoPdf(pdf As String) As String
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim s = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return s
        End Using
    End Function

    ''' <summary>Factura 01 de la serie 1 por 123.45 (dos líneas, vendedor V01) a un cliente nuevo.</summary>
    Private Shared Function Factura(ByRef ruc As String, Optional vendedor As String = "V01") As Integer
        Dim nro As Integer = Nuevo()
        ruc = "20" & nro.ToString().PadLeft(9, "0"c)
        Sql("INSERT INTO tbl_clientes (ruc, Nombre, Direccion, id_tipdoc, id_condpago, email) VALUES (@r, @n, 'JR. P12 123', 6, 1, 'cliente@p12.test')",
            Par("@r", ruc), Par("@n", "CLIENTE P12 " & nro))
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, Hora, FechaHora, id_cliente, Cliente, id_vendedor, id_condpago, SubTotal, Impuestos, Total, Venta, Estado) " &
            "VALUES (1, @v, '01', CURDATE(), CURTIME(), NOW(), @r, @n, @ve, 1, 104.62, 18.83, 123.45, 123.45, 1)",
            Par("@v", nro), Par("@r", ruc), Par("@n", "CLIENTE P12 " & nro), Par("@ve", vendedor))
        Dim arts = {"P12A" & nro, "P12B" & nro}
        Sql("INSERT INTO tbl_articulos (id, Descripcion, Umedida, id_tax, comision) VALUES (@a, 'CUADERNO P12', 'UN', 1, 5), (@b, 'LAPICERO P12', 'UN', 1, 0)",
            Par("@a", arts(0)), Par("@b", arts(1)))
        Dim lineas = {New With {.Cant = 2D, .Precio = 50D, .Venta = 100D}, New With {.Cant = 1D, .Precio = 23.45D, .Venta = 23.45D}}
        For i = 0 To 1
            Dim l = lineas(i)
            Sql("INSERT INTO tbl_ventad (id_terminal, id_venta, TipDoc, Secuencia, id_articulo, Flag, Cantidad, Precio, Total, Subtotal, Impuestos, Venta, Saldo) " &
                "VALUES (1, @v, '01', @s, @a, 'P', @c, @p, @t, ROUND(@t / 1.18, 2), @t - ROUND(@t / 1.18, 2), @t, @c)",
                Par("@v", nro), Par("@s", i + 1), Par("@a", arts(i)), Par("@c", l.Cant), Par("@p", l.Precio), Par("@t", l.Venta))
        Next
        Return nro
    End Function

    ' ── los trabajos ───────────────────────────────────────────────────

    <Fact>
    Public Sub Comprobante_SeImprimeEnA4YEnTicket80mmConElImporteEnLetras()
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc)
        Dim docs = Carpeta("docs")
        Declaraciones.Ruta = Carpeta("tickets")
        Sql("DELETE FROM tbl_imprinters WHERE td = '01' AND serie = 1 AND terminal = @t", Par("@t", My.Computer.Name))
        Sql("INSERT INTO tbl_imprinters (td, serie, terminal, Impresora, Tipo, Papel, Driver) VALUES ('01', 1, @t, 'P12TICKET', 2, 1, 0)", Par("@t", My.Computer.Name))

        InvocaImpresiones.MandaImpresionComprobantes("01", 1, nro, docs, False)

        Dim a4 = TextoPdf(Directory.GetFiles(docs, "*.pdf").Single())
        Assert.Contains("CLIENTE P12 " & nro, a4)
        Assert.Contains("123.45", a4)
        Assert.Contains("CIENTO VEINTITRES CON 45/100", a4)
        Dim ticket = TextoPdf(Directory.GetFiles(Declaraciones.Ruta, "*.pdf").Single())
        Assert.Contains("123.45", ticket)
        Assert.Contains("CIENTO VEINTITRES CON 45/100", ticket)
    End Sub

End Class
