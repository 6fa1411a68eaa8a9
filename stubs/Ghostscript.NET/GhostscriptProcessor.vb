' Stand-in for Ghostscript.NET.Processor.GhostscriptProcessor (the Ghostscript renderer, not served here).
' StartProcessing takes the switches the callers build; a job for a printer (-sOutputFile=%printer%NAME,
' the Windows printer device) hands the PDF after -f to that CUPS queue with `lp`, which renders it
' itself, with -dNumCopies copies (its path with the platform's separator, as MONO_IOMAP reads the
' callers' backslashes). Other switches are not rendered.
Namespace Ghostscript.NET.Processor

    Public Class GhostscriptProcessor
        Implements IDisposable

        Public Sub New()
        End Sub

        ' args: the Ghostscript command line, args(0) standing for the program name.
        ' stdIO: the standard input/output handler (the callers pass Nothing).
        Public Sub StartProcessing(args As String(), stdIO As Object)
            Dim impresora As String = Nothing, archivo As String = Nothing, copias As String = "1"
            For i As Integer = 0 To args.Length - 1
                If args(i).StartsWith("-sOutputFile=%printer%") Then impresora = args(i).Substring("-sOutputFile=%printer%".Length)
                If args(i).StartsWith("-dNumCopies=") Then copias = args(i).Substring("-dNumCopies=".Length)
                If args(i) = "-f" AndAlso i + 1 < args.Length Then archivo = args(i + 1).Replace("\"c, IO.Path.DirectorySeparatorChar)
            Next
            If String.IsNullOrEmpty(impresora) OrElse String.IsNullOrEmpty(archivo) Then Return
            Dim psi As New System.Diagnostics.ProcessStartInfo("lp", $"-d ""{impresora}"" -n {copias} ""{archivo}""") With {
                .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
            Using p = System.Diagnostics.Process.Start(psi)
                Dim err As String = p.StandardError.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New InvalidOperationException("lp: " & err)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
