' Menu and toolbar handlers for the main docking window. Most handlers open a form in one of two
' ways: as a docked document tab in DockPanel that stays open, or as a modal dialog, usually
' inside Using so it is disposed when it closes. Entries that manage permissions, profiles or
' movement types first call Edocument.AcesoGerente() and stop with a warning if it returns False.
' A timer pushes PDF files from a temporary folder and pauses itself while it works. A CRM button
' on TsTopBar is created, refreshed or removed by ActualizarCrm, and AbrirPanelCrm opens the CRM
' and then asks for a refresh.
Imports WeifenLuo.WinFormsUI.Docking
Imports System.IO
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json.Linq

Partial Public Class Main
    Inherits DockContent

    ' Número (id) de la caja chica de gastos abierta; vacío si no hay ninguna.
    Friend LblNumero_cchicah As New Label()

    ' ===== REPORTES =====

    Private Sub mnuReporteVariaciones_Click(sender As Object, e As EventArgs) Handles mnuReporteVariaciones.Click
        ' The Try covers the form's constructor and its dialog, so an error in either shows a
        ' message instead of leaving the click handler.
        Try
            Using f As New frmReporteVariaciones()
                ' ShowDialog is called without an owner here, unlike the dialogs below that pass
                ' Me; it blocks until the dialog closes, and then Using disposes it.
                f.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al abrir Reporte de variaciones:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ===== ACCESOS =====

    Private Sub mnuPermisosUsuario_Click(sender As Object, e As EventArgs) Handles mnuPermisosUsuario.Click
        Try
            ' Permission gate: if this returns False, the form is never constructed.
            If Not Edocument.AcesoGerente() Then
                MessageBox.Show("Solo Administrador/Gerencia puede gestionar permisos.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' No Using here, because Show returns at once and the tab must outlive this method;
            ' disposing at End Using would close the tab just opened.
            Dim f As New frmPermisosUsuario()
            f.Show(DockPanel, DockState.Document)
        Catch ex As Exception
            MessageBox.Show("Error al abrir Permisos por usuario:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuPermisosVenta_Click(sender As Object, e As EventArgs) Handles mnuPermisosVenta.Click
        Try
            If Not Edocument.AcesoGerente() Then
                MessageBox.Show("Solo Administrador/Gerencia puede gestionar permisos de venta.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Modal with Me as owner, so the dialog stays above the main window; Using disposes it
            ' once ShowDialog returns.
            Using f As New frmPermisosVenta()
                f.ShowDialog(Me)
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al abrir Permisos de series y tipos:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuPerfilesAcceso_Click(sender As Object, e As EventArgs) Handles mnuPerfilesAcceso.Click
        Try
            If Not Edocument.AcesoGerente() Then
                MessageBox.Show("Solo Administrador/Gerencia puede gestionar perfiles de acceso.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim f As New frmPerfilesAcceso()
            f.Show(DockPanel, DockState.Document)
        Catch ex As Exception
            MessageBox.Show("Error al abrir Perfiles de Acceso:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ===== INTERCAMBIO =====

    Private Sub mnuCustomers_Click(sender As Object, e As EventArgs) Handles mnuCustomers.Click
        ' Each click builds a new instance, so clicking again opens a second tab rather than
        ' focusing the first one.
        Dim frm As New Clientes()
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuWarehouse_Click(sender As Object, e As EventArgs) Handles mnuWarehouse.Click
        Dim frm As New Almacenes()
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuPrecios_Click(sender As Object, e As EventArgs) Handles mnuPrecios.Click
        Dim frm As New PreciosLista()
        frm.Show(DockPanel, DockState.Document)
    End Sub

    ' ===== MENÚ SUPERIOR =====

    Private Sub btnUsers_Click(sender As Object, e As EventArgs) Handles btnUsers.Click
        Dim frm As New Usuarios
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnCambiarPass_Click(sender As Object, e As EventArgs) Handles btnCambiarPass.Click
        Dim frm As New CambiarPassword
        frm.ShowDialog(Me)
    End Sub

    Private Sub mnuEmpresa_Click(sender As Object, e As EventArgs) Handles mnuEmpresa.Click
        Dim frm As New Empresa
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuStockTiendas_Click(sender As Object, e As EventArgs) Handles mnuStockTiendas.Click
        Dim frm As New PuntosVenta
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnCajaChica_Click(sender As Object, e As EventArgs) Handles btnCajaChica.Click
        ' Same pattern as the handlers above; there is no Try, so a constructor error surfaces as
        ' an unhandled UI exception.
        Dim frm As New registrodecajachica
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuEmitirCupon_Click(sender As Object, e As EventArgs) Handles mnuEmitirCupon.Click
        ' These dialog handlers have no Try: an exception from the form goes to the application's
        ' unhandled-exception handling.
        Using f As New frmEmitirCupon()
            f.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuReporteCupones_Click(sender As Object, e As EventArgs) Handles mnuReporteCupones.Click
        Using f As New frmReporteCupones()
            f.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuServidorImpresion_Click(sender As Object, e As EventArgs) Handles mnuServidorImpresion.Click
        Using f As New frmServidorImpresion()
            f.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuDispositivosApk_Click(sender As Object, e As EventArgs) Handles mnuDispositivosApk.Click
        Using f As New frmAprovisionarDispositivo()
            f.ShowDialog(Me)
        End Using
    End Sub

    Private Sub MnuCasher_Click(sender As Object, e As EventArgs) Handles MnuCasher.Click
        Dim frm As New cajas
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnRegenerarstock_Click(sender As Object, e As EventArgs) Handles btnRegenerarstock.Click
        Dim frm As New StockFecha
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuRepararImpresion_Click(sender As Object, e As EventArgs) Handles mnuRepararImpresion.Click
        Try
            ' The script is looked up in a Tools folder under the executable's directory, not
            ' under the current working directory.
            Dim bat As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Tools", "Reparar-Impresion.bat")
            ' Stops with the full path in the message, so the user can see where the file was
            ' expected.
            If Not System.IO.File.Exists(bat) Then
                MessageBox.Show(Me, "No se encontró el reparador de impresión:" & vbCrLf & bat, "Reparar impresión", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' UseShellExecute = True lets the shell run the .bat through its file association.
            ' WorkingDirectory set to the Tools folder makes relative paths inside the script
            ' resolve there.
            Dim psi As New System.Diagnostics.ProcessStartInfo(bat) With {
                .UseShellExecute = True,
                .WorkingDirectory = System.IO.Path.GetDirectoryName(bat)
            }
            ' The process is not waited on; the handler returns as soon as the script starts, and
            ' it reports no exit code.
            System.Diagnostics.Process.Start(psi)
        Catch ex As Exception
            MessageBox.Show(Me, "No se pudo iniciar el reparador de impresión:" & vbCrLf & ex.Message, "Reparar impresión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ' ===== POR PESO / RECUPEROS =====

    Private Sub mnuSalidasValorizadas_Click(sender As Object, e As EventArgs) Handles mnuSalidasValorizadas.Click
        Try
            ' Unlike most logistics entries, these inventory forms are modal and have no owner;
            ' the Try reports construction or display errors.
            Using frm As New frmSalidasValorizadas()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al abrir Salidas valorizadas:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ===== AJUSTE POR INVENTARIO =====

    Private Sub mnuAjusteInventario_Click(sender As Object, e As EventArgs) Handles mnuAjusteInventario.Click
        Try
            Using frm As New frmAjusteInventario()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al abrir Ajuste de inventario:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuAprobarAjustes_Click(sender As Object, e As EventArgs) Handles mnuAprobarAjustes.Click
        Try
            Using frm As New frmAprobarAjustes()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al abrir Aprobar ajustes:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ===== CXC =====

    Private Sub btnreportevarios_Click(sender As Object, e As EventArgs) Handles btnreportevarios.Click
        ' Uses the VB default form instance rather than New, so one shared instance is shown
        ' modally on each click.
        Reportes.ShowDialog()
    End Sub
    Private Sub btnCobrarvendedor_Click(sender As Object, e As EventArgs) Handles btnCobrarvendedor.Click
        reporteCobrarVendedor.ShowDialog()
    End Sub

    ' ===== LOGÍSTICA =====

    Private Sub btnCamiones_Click(sender As Object, e As EventArgs) Handles btnCamiones.Click
        Dim frm As New Camiones
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnControlCarga_Click(sender As Object, e As EventArgs) Handles btnControlCarga.Click
        Dim frm As New PackingCheck
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub BtnPlanificadorRutas_Click(sender As Object, e As EventArgs) Handles BtnPlanificadorRutas.Click
        Dim frm As New Planificadorderutas
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnGuiasremision_Click(sender As Object, e As EventArgs) Handles btnGuiasremision.Click
        Dim frm As New RegistrodeGuias
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnStock_Click(sender As Object, e As EventArgs) Handles btnStock.Click
        Dim frm As New Stock
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnMovimientos_Click(sender As Object, e As EventArgs) Handles btnMovimientos.Click
        Dim frm As New MovimientodeInventario
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnConteofisico_Click(sender As Object, e As EventArgs) Handles btnConteofisico.Click
        Dim frm As New TomaInventarios
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnImpresionQR_Click(sender As Object, e As EventArgs) Handles btnImpresionQR.Click
        Dim frm As New PackingPrinter
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnChoferes_Click(sender As Object, e As EventArgs) Handles btnChoferes.Click
        Dim frm As New Choferes
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnTranspEmpresas_Click(sender As Object, e As EventArgs) Handles btnTranspEmpresas.Click
        Dim frm As New TranspEmpresas
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnVendedor_Click(sender As Object, e As EventArgs) Handles btnVendedor.Click
        Dim frm As New Vendedores
        frm.Show(DockPanel, DockState.Document)
    End Sub
    Private Sub mnuOcompra_Click(sender As Object, e As EventArgs) Handles mnuOcompra.Click
        ' Default instance shown as a tab. If it was closed and disposed, the default-instance
        ' mechanism creates a fresh one on the next access; otherwise the existing one is shown
        ' again.
        frmGestionOrdenesCompra.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuAprobacionesOC_Click(sender As Object, e As EventArgs) Handles mnuAprobacionesOC.Click
        frmAprobacionesPendientes.Show(DockPanel, DockState.Document)
    End Sub

    ''' <summary>
    ''' The timer is off while EnviaDocumentos runs, so the next interval only starts counting after
    ''' the send finishes.
    ''' </summary>
    Private Sub TmVerifica_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmVerifica.Tick
        TmVerifica.Enabled = False
        Try
            ' Sends the *.pdf files found in Declaraciones.RutaSunatTempo; the same folder and
            ' pattern go to the log on failure.
            EnviaDocumentos(Declaraciones.RutaSunatTempo, "*.pdf")
        Catch ex As Exception
            GuardarLogError("TmVerifica_Tick", ex, Declaraciones.RutaSunatTempo, "*.pdf")
        Finally
            ' Re-enabled in Finally, so one failed pass does not stop later attempts; an exception
            ' only costs a log entry.
            TmVerifica.Enabled = True
        End Try

    End Sub

    Private Sub mnuRepContenedores_Click(sender As Object, e As EventArgs) Handles mnuRepContenedores.Click
        Dim frm As New frmReporteContenedores
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuTipoCambio_Click(sender As Object, e As EventArgs) Handles mnuTipoCambio.Click
        Dim frm As New frmTipoCambio
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuIngresoOC_Click(sender As Object, e As EventArgs) Handles mnuIngresoOC.Click
        frmSeleccionarOC.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub ExploradorDeRecepcionesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExploradorDeRecepcionesToolStripMenuItem.Click
        frmGestionRecepciones.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuPrinters_Click(sender As Object, e As EventArgs) Handles mnuPrinters.Click
        Impresoras.ShowDialog()
    End Sub

    ''' <summary>
    ''' One handler serves two menu items, and each click opens a new monitor tab.
    ''' </summary>
    Private Sub mnuMonitor_Click(sender As Object, e As EventArgs) Handles mnuMonitor.Click, MonitorSunatToolStripMenuItem.Click
        Dim frm As New MonitorSunat
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuDocumentosporcobrar_Click(sender As Object, e As EventArgs) Handles mnuDocumentosporcobrar.Click
        Dim frm As New Registrodecuentasporcobrar
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuMovimientodebancos_Click(sender As Object, e As EventArgs) Handles mnuMovimientodebancos.Click
        Dim frm As New RegistrodeVouchers
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnSireDescargas_Click(sender As Object, e As EventArgs) Handles btnSireDescargas.Click
        Dim frm As New frmDescargaSIREv2
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnRvieDescargas_Click(sender As Object, e As EventArgs) Handles btnRvieDescargas.Click
        Dim frm As New frmDescargaRVIE
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuComisionesVendedores_Click(sender As Object, e As EventArgs) Handles mnuComisionesVendedores.Click
        Dim frm As New ExploraComisiones
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuCentrosCosto_Click(sender As Object, e As EventArgs) Handles mnuCentrosCosto.Click
        Dim frm As New frmCentrosCosto
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuTesoreria_Click(sender As Object, e As EventArgs) Handles mnuTesoreria.Click
        Dim frm As New frmTesoreria
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuGestores_Click(sender As Object, e As EventArgs) Handles mnuGestores.Click
        Dim frm As New frmGestores
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub mnuTiposMovimiento_Click(sender As Object, e As EventArgs) Handles mnuTiposMovimiento.Click
        ' The check sits outside the Try, so an exception thrown by AcesoGerente itself is not
        ' caught by this handler's message box.
        If Not Edocument.AcesoGerente() Then
            MessageBox.Show("Solo Administrador/Gerencia puede editar los tipos de movimiento de almacén.",
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Try
            Dim f As New frmTiposMovimiento()
            f.Show(DockPanel, DockState.Document)
        Catch ex As Exception
            MessageBox.Show("Error al abrir Tipos de movimiento:" & vbCrLf & ex.Message,
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuTablaSunat10_Click(sender As Object, e As EventArgs) Handles mnuTablaSunat10.Click
        Dim frm As New frmTablaSunat10
        frm.Show(DockPanel, DockState.Document)
    End Sub

    ''' <summary>
    ''' Errors are written to the event log only; the user sees no message if the dialog fails to
    ''' open.
    ''' </summary>
    Private Sub AbrirCertificadosDigitales()
        Try
            Using f As New CertificadosDigitales()
                f.ShowDialog(Me)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AbrirCertificadosDigitales", ex, Nothing)
        End Try
    End Sub

    Private Sub AbrirPanelAlertas()
        MostrarPanelAlertas(True)
    End Sub

    ''' <summary>
    ''' Async Sub, so callers do not wait for it. All exceptions are handled inside because nothing
    ''' awaits the result. The _crmConsultando flag makes overlapping calls return at once instead
    ''' of running two queries.
    ''' </summary>
    Private Async Sub ActualizarCrm()
        ' Checked before being set, so a call that returns here leaves the flag owned by the
        ' running refresh.
        If _crmConsultando Then Exit Sub
        ' Set before the Try, so the Finally clears it on every path, including the Exit Sub
        ' statements inside the Try.
        _crmConsultando = True
        Try
            ' Does nothing until the toolbar exists and a session has been authenticated; the
            ' button is left as it is.
            If TsTopBar Is Nothing OrElse Not BDTools.SesionAutenticada Then Exit Sub

            Dim boton As ToolStripItem = Nothing
            ' The button is found by its Name key, which is the same "mnuCrm" set when it is
            ' created below; IndexOfKey returns -1 if it is absent.
            Dim idx As Integer = TsTopBar.Items.IndexOfKey("mnuCrm")
            If idx >= 0 Then boton = TsTopBar.Items(idx)

            ' With no CRM configured, any existing button is removed, so the button is only shown
            ' while configuration is present.
            If Not AvisoWhatsApp.CrmConfigurado() Then
                If boton IsNot Nothing Then TsTopBar.Items.Remove(boton)
                Exit Sub
            End If

            ' TryCast yields Nothing when no item was found or when the item with that key is not
            ' a ToolStripButton; either case goes to the creation branch.
            Dim btn As ToolStripButton = TryCast(boton, ToolStripButton)
            If btn Is Nothing Then
                btn = New ToolStripButton() With {
                    .Name = "mnuCrm",
                    .Text = "💬 CRM",
                    .DisplayStyle = ToolStripItemDisplayStyle.Text,
                    .Font = New Font("Segoe UI Semibold", 9.0F),
                    .ForeColor = Color.FromArgb(33, 73, 117),
                    .AutoSize = True,
                    .ToolTipText = "Abrir el CRM de WhatsApp"
                }
                ' The click handler is attached only when the button is created, so repeated
                ' refreshes do not attach it more than once.
                AddHandler btn.Click, AddressOf AbrirPanelCrm
                TsTopBar.AutoSize = True
                ' Inserted at index 0, so the CRM button is the leftmost item on the top bar.
                TsTopBar.Items.Insert(0, btn)
            End If

            ' The continuation after Await resumes on the UI thread through the WinForms
            ' synchronization context, which lets the code below set button properties directly.
            Dim resumen = Await AvisoWhatsApp.ConsultarResumenChatsAsync()
            If resumen.Ok Then
                ' Example: SinResponder = 3 gives the text "💬 CRM (3)" in bold orange; zero
                ' restores the plain Semibold blue look, so a later refresh clears the highlight.
                If resumen.SinResponder > 0 Then
                    btn.Text = "💬 CRM (" & resumen.SinResponder & ")"
                    btn.Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)
                    btn.ForeColor = Color.FromArgb(196, 88, 0)
                Else
                    btn.Text = "💬 CRM"
                    btn.Font = New Font("Segoe UI Semibold", 9.0F)
                    btn.ForeColor = Color.FromArgb(33, 73, 117)
                End If
                ' Example: 3 unanswered, 5 open and 1 unassigned gives "3 chat(s) sin responder ·
                ' 5 abierto(s) · 1 sin asignar" followed by the click hint on a second line.
                btn.ToolTipText = resumen.SinResponder & " chat(s) sin responder · " &
                    resumen.Abiertas & " abierto(s) · " & resumen.SinAsignar &
                    " sin asignar" & vbCrLf & "Clic para abrir el CRM"
            Else
                ' When the query fails, the button stays clickable but turns gray, and the tooltip
                ' shows resumen.Mensaje in place of the counts.
                btn.Text = "💬 CRM"
                btn.Font = New Font("Segoe UI Semibold", 9.0F)
                btn.ForeColor = Color.Gray
                btn.ToolTipText = resumen.Mensaje & vbCrLf & "Clic para abrir el CRM"
            End If
        Catch ex As Exception
            ' Logging is wrapped in its own Try so a failure while logging cannot escape the Async
            ' Sub.
            Try
                EventLogHelper.LogError("Main.ActualizarCrm", ex, "")
            Catch
            End Try
        Finally
            _crmConsultando = False
        End Try
    End Sub


    ' Abre el panel CRM de WhatsApp en el navegador.
    Private Sub AbrirPanelCrm()
        Try
            ' An empty result is treated as an invalid address, and the message names the setting
            ' key wa_crm_url.
            Dim url As String = AvisoWhatsApp.UrlPanelCrm()
            If url.Length = 0 Then
                MessageBox.Show(Me, "La dirección del CRM (clave wa_crm_url) no es válida.",
                                "CRM", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' UseShellExecute = True hands the URL to the shell, which opens it in the default
            ' browser.
            Diagnostics.Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
            ' Refreshes the button counts after opening; the call is not awaited, so this method
            ' returns while the query is still running.
            ActualizarCrm()
        Catch ex As Exception
            MessageBox.Show(Me, "No se pudo abrir el CRM: " & ex.Message, "CRM",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub AbrirAccesoMovil()
        Try
            ' Modal with Me as owner; unlike the dialog helpers below, a failure here is shown to
            ' the user and not only logged.
            Using f As New frmQRAcceso()
                f.ShowDialog(Me)
            End Using
        Catch ex As Exception
            MessageBox.Show(Me, "No se pudo abrir: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ' =============================================================
    ' Gestión del esquema
    ' =============================================================

    Private Sub AbrirActualizarEsquema()
        ' The schema, access-simulator, external-API and orchestrator helpers share this shape: a
        ' modal owned dialog, disposed by Using, with errors sent only to the event log.
        Try
            Using f As New frmActualizarEsquema()
                f.ShowDialog(Me)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Main.AbrirActualizarEsquema", ex, "")
        End Try
    End Sub

    Private Sub AbrirSimuladorAccesos()
        Try
            ' Same pattern: a failure to build or show the dialog leaves only an event-log entry
            ' under Main.AbrirSimuladorAccesos.
            Using f As New frmSimuladorAccesos()
                f.ShowDialog(Me)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Main.AbrirSimuladorAccesos", ex, "")
        End Try
    End Sub

    Private Sub AbrirConfigApisExternas()
        Try
            ' Same modal-and-log pattern; the log source name identifies which helper failed.
            Using f As New frmConfigApisExternas()
                f.ShowDialog(Me)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Main.AbrirConfigApisExternas", ex, "")
        End Try
    End Sub

    Private Sub AbrirOrquestadorEsquema()
        Try
            ' Same modal-and-log pattern, logged under Main.AbrirOrquestadorEsquema.
            Using f As New frmOrquestadorEsquema()
                f.ShowDialog(Me)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Main.AbrirOrquestadorEsquema", ex, "")
        End Try
    End Sub

End Class
