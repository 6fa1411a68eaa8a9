' Stand-in for the Windows raw-printer path (winspool.drv OpenPrinter/StartDocPrinter/WritePrinter), which
' does not exist off Windows: a printer is a device, so each job's bytes are appended to a file named after
' the printer, in the folder of the RALRALIO_PRINTER_DIR environment variable (by default
' <temp>/RalraLioPrinter), where a run can read what was printed.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Public Class RawPrinterHelper

    Private _abierta As String

    Public Shared ReadOnly Property Carpeta As String
        Get
            Dim d = Environment.GetEnvironmentVariable("RALRALIO_PRINTER_DIR")
            If String.IsNullOrEmpty(d) Then d = Path.Combine(Path.GetTempPath(), "RalraLioPrinter")
            Directory.CreateDirectory(d)
            Return d
        End Get
    End Property

    Public Shared Function ArchivoDe(printerName As String) As String
        Dim n = If(String.IsNullOrEmpty(printerName), "default", printerName)
        For Each c In Path.GetInvalidFileNameChars()
            n = n.Replace(c, "_"c)
        Next
        Return Path.Combine(Carpeta, n & ".prn")
    End Function

    Private Shared Function Escribir(printerName As String, bytes As Byte()) As Boolean
        If bytes Is Nothing Then Return False
        Using fs As New FileStream(ArchivoDe(printerName), FileMode.Append, FileAccess.Write, FileShare.Read)
            fs.Write(bytes, 0, bytes.Length)
        End Using
        Return True
    End Function

    Public Sub OpenPrint(printerName As String)
        _abierta = printerName
    End Sub

    Public Sub ClosePrint()
        _abierta = Nothing
    End Sub

    Public Function SendStringToPrinter(printerName As String, texto As String) As Boolean
        Return Escribir(printerName, Encoding.GetEncoding(858).GetBytes(If(texto, "")))
    End Function

    Public Function SendBytesToPrinter(printerName As String, pBytes As IntPtr, dwCount As Integer) As Boolean
        Dim bytes(dwCount - 1) As Byte
        Marshal.Copy(pBytes, bytes, 0, dwCount)
        Return Escribir(printerName, bytes)
    End Function

    Public Function SendBytesToOpenPrinter(bytes As Byte()) As Boolean
        Return Escribir(_abierta, bytes)
    End Function

    Public Function SendBytesToLocalPrinter(printerName As String, bytes As Byte()) As Boolean
        Return Escribir(printerName, bytes)
    End Function

End Class
