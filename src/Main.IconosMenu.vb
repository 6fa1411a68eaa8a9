' Assigns icons to the form's menu and toolbar items, using PNG files from an Iconos folder beside
' the application. A single dictionary pairs each item with a file name, and two passes read it.
' The first pass loads the files from disk. The second pass fills any item still without an image
' by calling IconoDibujado with the file name and 24. Items that already have an image keep it.
' Any exception ends the work early and is logged, so items handled before the error keep their
' icons.
Partial Public Class Main
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private Sub AsignarIconosMenu()
        Try
            Dim dirIconos As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Iconos")
            ' Keys are the menu items and values are file names relative to dirIconos. Values may
            ' repeat: both password items use par_password.png and each gets its own Bitmap.
            Dim iconoPorMenu As New Dictionary(Of ToolStripItem, String) From {
                {mnuSeguridad, "menu_seguridad.png"},
                {mnuAccesosUsuarios, "sec_accesos.png"},
                {mnuGestionAccesos, "sec_gestion_accesos.png"},
                {mnuPerfilesAcceso, "sec_perfiles.png"},
                {mnuPermisosUsuario, "sec_permisos.png"},
                {mnuPermisosVenta, "sec_series.png"},
                {mnuProduccion, "menu_produccion.png"},
                {mnuRecetas, "prod_recetas.png"},
                {mnuProduccionLote, "prod_lote.png"},
                {mnuIngresoAlmacen, "prod_ingreso.png"},
                {mnuReporteVariaciones, "prod_variaciones.png"},
                {mnuReportesOC, "oc_reportes.png"},
                {mnuRepContenedores, "oc_contenedores.png"},
                {mnuSalidasValorizadas, "rep_salidas_valorizadas.png"},
                {mnuAjusteInventario, "rep_ajuste_inventario.png"},
                {mnuAprobarAjustes, "rep_aprobar_ajustes.png"},
                {btnCambiarPass, "par_password.png"},
                {mnuRegistroVentas, "ventas_registro.png"},
                {btnRvieDescargas, "ventas_rvie.png"},
                {mnuPromociones, "vta_promociones.png"},
                {mnuTipoCambio, "fin_tipocambio.png"},
                {mnuTesoreria, "fin_tesoreria.png"},
                {mnuConfiguracion, "cfg_configuracion.png"},
                {mnuCfgGeneral, "cfg_general.png"},
                {mnuCfgComercial, "cfg_comercial.png"},
                {mnuCfgLogistica, "cfg_logistica.png"},
                {mnuCfgFinanzas, "cfg_finanzas.png"},
                {mnuAreasPreparacion, "cfg_areas_preparacion.png"},
                {mnuSalones, "cfg_salones.png"},
                {mnuMesas, "cfg_mesas.png"},
                {mnuMonitorCocina, "cfg_monitor_cocina.png"},
                {mnuModificadores, "cfg_modificadores.png"},
                {mnuSegAutorizaciones, "cfg_seguridad.png"},
                {MonitorSunatToolStripMenuItem, "mnu_monitor_sunat.png"},
                {mnuMonitorComprobantes, "mnu_comprobantes.png"},
                {tsmiCambiarPass, "par_password.png"},
                {tsmiCrearPin, "par_pin.png"},
                {tsmiCerrarSesion, "mnu_cerrar_sesion.png"},
                {mnuEmitirCupon, "vta_cupon.png"},
                {mnuReporteCupones, "vta_cupon_reporte.png"},
                {mnuServidorImpresion, "cfg_servidor.png"},
                {mnuDispositivosApk, "cfg_dispositivos.png"},
                {mnuTiposMovimiento, "cfg_tipos_movimiento.png"},
                {mnuRepararImpresion, "mnu_reparar_impresion.png"}
            }

            For Each kvp As KeyValuePair(Of ToolStripItem, String) In iconoPorMenu
                If kvp.Key Is Nothing Then Continue For
                ' An image that is already set, for example by the designer, is never replaced by
                ' either pass.
                If kvp.Key.Image IsNot Nothing Then Continue For

                Dim pathArchivo As String = System.IO.Path.Combine(dirIconos, kvp.Value)
                If System.IO.File.Exists(pathArchivo) Then
                    ' The bytes are read into memory first so the file is not held open. The image
                    ' is then copied into a new Bitmap, because an image built with FromStream
                    ' depends on its stream, and both Using blocks dispose the stream and the
                    ' source image.
                    Using fs As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(pathArchivo))
                        Using img As System.Drawing.Image = System.Drawing.Image.FromStream(fs)
                            kvp.Key.Image = New System.Drawing.Bitmap(img)
                        End Using
                    End Using
                End If
            Next

            ' The fallback runs only after every file has been tried, so an item gets a drawn icon
            ' only when its file is missing.
            For Each kvp As KeyValuePair(Of ToolStripItem, String) In iconoPorMenu
                If kvp.Key Is Nothing Then Continue For
                If kvp.Key.Image Is Nothing Then kvp.Key.Image = IconoDibujado(kvp.Value, 24)
            Next
        Catch ex As Exception
            ' The error is logged instead of being raised, so the form keeps running even if some
            ' or all icons fail to load.
            EventLogHelper.LogError("Main.AsignarIconosMenu", ex, Nothing)
        End Try
    End Sub

End Class
