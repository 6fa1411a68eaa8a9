Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Ticket ESC/POS para imprimir al momento de aplicar un cupón.
'''
''' Arma desde cero los comandos ESC/POS y los envía por RAW a la impresora
''' vía RawPrinterHelper.
''' 
''' Se envía dos veces (copia cliente + copia caja), en bloques separados con su
''' comando de corte.
''' </summary>
Public Class EscPosCuponUso

    Private ReadOnly buffer As New List(Of Byte)
    Private ReadOnly printerName As String
    Private ReadOnly rawPrinter As New RawPrinterHelper

    Private Const ESC As Byte = &H1B
    Private Const GS As Byte = &H1D
    Private Const LF As Byte = &HA

    Public Sub New(printerName As String)
        Me.printerName = printerName
    End Sub

    ''' <summary>
    ''' Imprime el ticket de uso de cupón. Manda el bloque dos veces (cliente + caja).
    ''' </summary>
    Public Sub Imprimir(idCupon As String,
                        origen As String,
                        valorAplicado As Decimal,
                        tipdoc As String,
                        serie As Integer,
                        numero As Integer,
                        cajero As String,
                        autorizadoPor As String)

        ' Each copy rebuilds the ticket from scratch with its own label, so each block carries its
        ' own init and cut.
        Dim copias() As String = {"COPIA CLIENTE", "COPIA CAJA"}
        For Each copia As String In copias
            buffer.Clear()
            Armar(idCupon, origen, valorAplicado, tipdoc, serie, numero, cajero, autorizadoPor, copia)
            EnviarBuffer()
        Next
    End Sub

    Private Sub Armar(idCupon As String,
                      origen As String,
                      valorAplicado As Decimal,
                      tipdoc As String,
                      serie As Integer,
                      numero As Integer,
                      cajero As String,
                      autorizadoPor As String,
                      copia As String)

        ' The company data is queried again for each copy. An empty name falls back to a fixed
        ' name, while the tax id can print blank.
        Dim empresaNom As String = Convert.ToString(Conexion.BuscarDato("SELECT IFNULL(NomComercial, Nombre) FROM tbl_empresa LIMIT 1", 0))
        Dim empresaRuc As String = Convert.ToString(Conexion.BuscarDato("SELECT id FROM tbl_empresa LIMIT 1", 0))
        If String.IsNullOrEmpty(empresaNom) Then empresaNom = "NANO Invoice"

        Init()

        ' Cabecera
        Center()
        Bold()
        AddLine(empresaNom)
        Normal()
        AddLine("RUC " & empresaRuc)
        Separator()

        BoldDouble()
        AddLine("USO DE CUPON")
        Normal()
        Center()
        AddLine(copia)
        Separator()

        ' Datos del cupón
        Left()
        AddLine("Cupon : " & idCupon)
        ' Any origin other than CORTESIA, in any letter case and including null, prints as
        ' Prepagado.
        AddLine("Tipo  : " & If(String.Equals(origen, "CORTESIA", StringComparison.OrdinalIgnoreCase), "Cortesia", "Prepagado"))
        Bold()
        ' The amount uses the current culture's N2 format, and the currency symbol is always S/
        ' whatever the coupon's currency.
        AddLine("Aplicado: S/ " & valorAplicado.ToString("N2"))
        Normal()
        ' The series is padded to three digits and the number to six, so 1 and 245 print as
        ' 001-000245.
        AddLine("Documento: " & tipdoc & " " & serie.ToString("000") & "-" & numero.ToString("000000"))
        AddLine("Fecha : " & Now.ToString("dd/MM/yyyy HH:mm"))
        AddLine("Cajero: " & cajero)
        ' The authorization line appears only when a non-blank name is given.
        If Not String.IsNullOrWhiteSpace(autorizadoPor) Then
            AddLine("Autorizo: " & autorizadoPor)
        End If
        Separator()

        Center()
        AddLine("Cupon de un solo uso.")
        AddLine("Saldo no reembolsable.")

        Feed()
        Feed()
        Cut()
    End Sub

    '=== Rutinas ESC/POS ===

    Private Sub Init()
        ' ESC@ (init) + ESC t 19 (tabla de caracteres)
        buffer.AddRange(New Byte() {ESC, &H40})
        ' Unlike the petty-cash ticket, no narrow font is selected, so this ticket uses the
        ' printer's default font.
        buffer.AddRange(New Byte() {ESC, &H74, &H13})
    End Sub

    Private Sub Center()
        buffer.AddRange(New Byte() {ESC, &H61, &H1})
    End Sub

    Private Sub Left()
        buffer.AddRange(New Byte() {ESC, &H61, &H0})
    End Sub

    Private Sub Bold()
        ' Bold sets only the emphasis bit, and Normal clears all bits, which matches the default
        ' font kept by Init.
        buffer.AddRange(New Byte() {ESC, &H21, &H8})
    End Sub

    Private Sub BoldDouble()
        buffer.AddRange(New Byte() {ESC, &H21, &H30})
    End Sub

    Private Sub Normal()
        buffer.AddRange(New Byte() {ESC, &H21, &H0})
    End Sub

    Private Sub Feed()
        buffer.Add(LF)
    End Sub

    Private Sub Cut()
        buffer.AddRange(New Byte() {GS, &H56, &H42, &H0})
    End Sub

    Private Sub Separator()
        ' The separator is a fixed 30 dashes, independent of the paper width.
        AddLine("------------------------------")
    End Sub

    Private Sub AddLine(text As String)
        buffer.AddRange(Cod(If(text, "")))
        buffer.Add(LF)
    End Sub

    Private Function Cod(text As String) As Byte()
        Return Encoding.GetEncoding(858).GetBytes(text)
    End Function

    Private Sub EnviarBuffer()
        Dim bytes() As Byte = buffer.ToArray()
        Dim len As Integer = bytes.Length
        Dim ptr As IntPtr = Marshal.AllocCoTaskMem(len)
        Try
            Marshal.Copy(bytes, 0, ptr, len)
            Dim ok As Boolean = rawPrinter.SendBytesToPrinter(printerName, ptr, len)
            ' Because a failure is only logged, the second copy is still attempted after the first
            ' fails.
            If Not ok Then
                ' Sin excepción: el cupón YA está gastado; si la impresión falla
                ' se reporta pero no se aborta el flujo.
                EventLogHelper.LogError("EscPosCuponUso: SendBytesToPrinter devolvió falso", Nothing, printerName)
            End If
        Finally
            Marshal.FreeCoTaskMem(ptr)
        End Try
    End Sub

End Class
