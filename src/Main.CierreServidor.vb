Imports Qios.DevSuite.Components.Ribbon
Imports MySql.Data.MySqlClient
Imports System.IO.Pipes
Imports System.Drawing.Imaging
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Drawing.Printing
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Data.OleDb
Imports System.ServiceModel
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports HtmlAgilityPack
Imports SourceGrid
Imports System.Data.SqlClient


Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Management
Imports WeifenLuo.WinFormsUI.Docking
Imports RalraLio.Facturacion
Imports System.Xml.Linq
Imports System.Threading
Imports System.Text.Json
Imports System.Net.Http.Headers


Partial Public Class Main
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' ── Cierre del SERVIDOR (API local) ──
    ' La instancia que actúa de servidor REST (esta máquina) debe comprobar, ANTES de
    ' cerrar, si hay tablets conectadas: nunca cerrar sin avisar.
    ' Distingue el cierre autorizado por código del "X" / Alt+F4 del usuario.
    ' Se activa por CÓDIGO tras pasar la comprobación.

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Cierre autorizado por código (tras la comprobación de abajo): dejar cerrar.
            If _cierreServidorAutorizado Then Exit Sub

            ' Apagado de Windows: no interceptar.
            If e.CloseReason = CloseReason.WindowsShutDown Then Exit Sub

            ' Si esta máquina es el SERVIDOR (API) y hay tablets conectadas, NO cerrar sin aviso.
            If Not EstaMaquinaEsServidorApi() Then Exit Sub
            Dim tablets As Integer = ApiServer.DispositivosConectados()
            ' With no tablets connected the form closes normally.
            If tablets <= 0 Then Exit Sub

            ' Button2 (No) is the default, so pressing Enter cancels the close instead of sending
            ' tablets away.
            Dim r As DialogResult = MessageBox.Show(
                $"Esta máquina es el SERVIDOR y hay {tablets} tablet(s) conectada(s).{vbCrLf}{vbCrLf}" &
                "Si cierras, dejarán de tomar pedidos, imprimir comandas y sincronizar." & vbCrLf & vbCrLf &
                $"¿Deseas AVISARLES para que se cierren y luego cerrar el servidor?{vbCrLf}(Sí = avisar y cerrar   ·   No = cancelar el cierre)",
                "Servidor con dispositivos conectados",
                MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)

            ' The close is cancelled on both answers. With Yes, the real close comes later from
            ' EsperarCierreTabletsYCerrar, which calls Me.Close with the flag set, so this handler
            ' runs again and lets the close through at the first check.
            e.Cancel = True
            If r = DialogResult.Yes Then
                ApiServer.OrdenarCerrarTodos()
                EsperarCierreTabletsYCerrar()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Main_FormClosing (guarda servidor)", ex, Nothing)
            ' Any failure while checking lets the close go ahead, so an error here never traps the
            ' user in a form that cannot be closed.
            e.Cancel = False   ' ante la duda, cierre NORMAL
        End Try
    End Sub

    ' Guarda del cierre aplicada ANTES de actualizar: si esta instancia es el
    ' SERVIDOR (API) y hay tablets conectadas, no actualizar sin aviso (perderían
    ' conexión entre la caída y el reinicio del servidor). Devuelve True si se
    ' puede continuar. Si continúa, avisa a las tablets y autoriza el cierre.
    Public Function PrepararCierreParaActualizacion() As Boolean
        Try
            ' No es el servidor: no afecta a nadie más que a esta app.
            If Not EstaMaquinaEsServidorApi() Then
                ' Setting the flag lets the close that the update starts pass through FormClosing
                ' without a second prompt.
                _cierreServidorAutorizado = True
                Return True
            End If
            Dim tablets As Integer = ApiServer.DispositivosConectados()
            If tablets <= 0 Then
                _cierreServidorAutorizado = True
                Return True
            End If
            ' Button2 (No) is the default here too, so pressing Enter cancels the update.
            Dim r As DialogResult = MessageBox.Show(
                $"Para actualizar hay que cerrar esta máquina (es el SERVIDOR) y hay {tablets} tablet(s) conectada(s).{vbCrLf}{vbCrLf}" &
                "Si aplicas ahora, se les avisará que se cierren y perderán conexión unos segundos hasta que el servidor vuelva a levantar tras la actualización." & vbCrLf & vbCrLf &
                "¿Expulsar las tablets y aplicar la actualización?" & vbCrLf & "(Sí = expulsar y aplicar   ·   No = cancelar)",
                "Actualizar el servidor",
                MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
            If r <> DialogResult.Yes Then Return False
            ' A failure to notify the tablets is ignored, and the update still goes ahead.
            Try : ApiServer.OrdenarCerrarTodos() : Catch : End Try
            _cierreServidorAutorizado = True
            Return True
        Catch ex As Exception
            EventLogHelper.LogError("Main.PrepararCierreParaActualizacion", ex, Nothing)
            ' Ante la duda, no bloquear la actualización (una leve caída es mal menor).
            _cierreServidorAutorizado = True
            Return True
        End Try
    End Function

    ' Muestra una cuenta atrás mientras las tablets reciben el aviso de cierre
    ' y, al llegar a cero, cierra el servidor.
    Private Sub EsperarCierreTabletsYCerrar()
        ' The label shows 15 at once and the timer takes off 1 each second, so the dialog closes
        ' on the 15th tick, about 15 seconds after it opens.
        Dim restantes As Integer = 15
        Using dlg As New Form()
            dlg.Text = "Cerrando servidor"
            dlg.FormBorderStyle = FormBorderStyle.FixedDialog
            ' Without a control box there is no close button, so the countdown normally ends
            ' through the timer tick at zero.
            dlg.ControlBox = False
            dlg.StartPosition = FormStartPosition.CenterScreen
            dlg.ClientSize = New Size(360, 90)
            Dim lbl As New System.Windows.Forms.Label() With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Font = New System.Drawing.Font("Segoe UI", 10)}
            dlg.Controls.Add(lbl)
            Dim tm As New System.Windows.Forms.Timer() With {.Interval = 1000}
            AddHandler tm.Tick, Sub()
                                    restantes -= 1
                                    lbl.Text = "Avisando a las tablets… el servidor se cerrará en " & restantes & " s"
                                    If restantes <= 0 Then
                                        tm.Stop()
                                        dlg.Close()
                                    End If
                                End Sub
            lbl.Text = "Avisando a las tablets… el servidor se cerrará en " & restantes & " s"
            tm.Start()
            ' Modal and owned by this form, so the main window waits here until the countdown
            ' closes the dialog.
            dlg.ShowDialog(Me)
            ' Stops the timer also when the dialog ended some other way, so no tick runs after the
            ' Using block.
            tm.Stop()
        End Using
        ' The flag must be set before Me.Close. Otherwise the new FormClosing would find tablets
        ' still connected, cancel again and show the question once more.
        _cierreServidorAutorizado = True
        Me.Close()
    End Sub

    ' ¿Esta máquina es el servidor REST (activo en tbl_servidor_impresion de su equipo)?
    Private Function EstaMaquinaEsServidorApi() As Boolean
        Try
            Dim v = HubEmpresas.Escalar(HubEmpresas.CsPara("sociedades"),
                "SELECT activo FROM tbl_servidor_impresion WHERE equipo=@e LIMIT 1",
                New MySql.Data.MySqlClient.MySqlParameter("@e", Environment.MachineName))
            ' Only an active value of exactly 1 counts. A missing row or NULL returns False.
            Return v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Convert.ToInt32(v) = 1
        Catch
            ' A failed query counts as "not the server", so closing or updating goes on with no
            ' warning to tablets.
            Return False
        End Try
    End Function

    Private Sub Main_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Al cerrar se detienen la cola de impresión, el servidor API y el bloqueo
        ' por inactividad, y se envían los reportes.
        Try : ColaImpresionWorker.Detener() : Catch : End Try
        ' Each stop has its own Try, so a failure in one does not skip the next stops or the
        ' report sending.
        Try : ApiServer.Detener() : Catch : End Try
        Try : InactividadBloqueo.Detener() : Catch : End Try
        EnviaReportes()

        MyBase.Dispose()
    End Sub

End Class
