' Stand-in for Ghostscript.NET.Processor.GhostscriptProcessor (the Ghostscript renderer, not served here):
' a plain stand-in. StartProcessing takes the switches the callers build (device, printer, copies, file)
' and completes without rendering or printing, so the code around a print call runs.
Namespace Ghostscript.NET.Processor

    Public Class GhostscriptProcessor
        Implements IDisposable

        Public Sub New()
        End Sub

        ' args: the Ghostscript command line, args(0) standing for the program name.
        ' stdIO: the standard input/output handler (the callers pass Nothing).
        Public Sub StartProcessing(args As String(), stdIO As Object)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
