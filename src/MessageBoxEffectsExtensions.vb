Imports System.Runtime.CompilerServices

''' <summary>ShowMessageToolsTrip como extensión de la etiqueta de estado (Main.LblMensaje.ShowMessageToolsTrip(...)).</summary>
Public Module MessageBoxEffectsExtensions
    ''' <summary>
    ''' The Extension attribute lets any ToolStripStatusLabel call this as its own method, as in
    ''' Main.LblMensaje.ShowMessageToolsTrip(...).
    ''' </summary>
    <Extension()>
    Public Sub ShowMessageToolsTrip(target As ToolStripStatusLabel, message As String,
                                    Optional type As MessageBoxEffects.MessageType = MessageBoxEffects.MessageType.None)
        ' Passes the label, text and type straight to MessageBoxEffects; when the type is left out
        ' it is None.
        MessageBoxEffects.ShowMessageToolsTrip(target, message, type)
    End Sub
End Module
