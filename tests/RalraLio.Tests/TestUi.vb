Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Red de seguridad de las pruebas: un MessageBox que quede abierto más de 8 segundos (nadie lo
''' contestó) se cierra y su texto se escribe en la salida, para que una prueba falle en vez de
''' dejar la corrida colgada.
''' </summary>
Friend Module TestUi
    Private _vigia As System.Threading.Timer
    Private ReadOnly _vistos As New Dictionary(Of Form, DateTime)

    Sub VigilarDialogos()
        If _vigia IsNot Nothing Then Return
        _vigia = New System.Threading.Timer(AddressOf Revisar, Nothing, 1000, 1000)
    End Sub

    Private Sub Revisar(estado As Object)
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If f.GetType().Name <> "MessageBoxForm" OrElse f.IsDisposed Then Continue For
                SyncLock _vistos
                    If Not _vistos.ContainsKey(f) Then _vistos(f) = Now
                    If (Now - _vistos(f)).TotalSeconds < 8 Then Continue For
                    _vistos.Remove(f)
                End SyncLock
                Console.WriteLine("[TestUi] diálogo sin respuesta cerrado: " & f.Text & " | " &
                                  String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                f.BeginInvoke(New MethodInvoker(Sub() f.Close()))
            Next
        Catch
        End Try
    End Sub
End Module
