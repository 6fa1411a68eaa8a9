Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports RalraLio

''' <summary>
''' Registro de ventas and Monitor SUNAT on series 904: the row's context menu (Ver XML y CDR,
''' Anular y reemitir), the credit-limit stop before Imprimir, Consultar estado en SUNAT with the
''' SOL user that the login reads for the demo company, and the user a baja change records.
''' </summary>
Public Class RegistroVentasMonitorSunatTests
    Private Const RUC As String = TestDb.RucEmpresa
    Private Shared ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "p03r")

    Public Sub New()
        TestDb.ConectarEmpresa()
        ' As the login leaves the session: the company's data from sociedades.tbl_empresas.
        Dim ingreso As New LoginsUser()
        GetType(LoginsUser).GetField("cnUser", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(ingreso, TestDb.Sociedades())
        ingreso.VariableEmpresa(RUC)
        Declaraciones.RucdeEmpresa = RUC
        For Each q As String In {
            "DELETE FROM tbl_ventah WHERE id_terminal=904", "DELETE FROM tbl_ventad WHERE id_terminal=904",
            "DELETE FROM tbl_monitor_sunat_pe WHERE serie=904", "DELETE FROM tbl_cuentasxcobrarh WHERE id_terminal=904",
            "INSERT IGNORE INTO tbl_clientes (ruc, id_tipdoc, Nombre) VALUES ('20690000904','6','CLIENTE P03R SAC')",
            "INSERT IGNORE INTO tbl_articulos (id, Descripcion, Umedida) VALUES ('P03R1','ARTICULO P03R','UND')",
            "INSERT IGNORE INTO tbl_terminales (id, tipdoc, Descripcion) VALUES (904,'01','P03R')",
            "REPLACE INTO tbl_cliente_limit_credit (id_cliente, Monto) VALUES ('20690000904', 100)",
            "INSERT INTO tbl_ventah (id_terminal,id_venta,TipDoc,Fecha,Hora,FechaHora,FechaVenc,id_cliente,Cliente,id_caja,id_condpago,Moneda,SubTotal,SubTotalB,Impuestos,Total,Venta,Comentarios) VALUES " &
                "(904,1,'01',CURDATE(),'10:00:00',NOW(),CURDATE() + INTERVAL 30 DAY,'20690000904','CLIENTE P03R SAC',7,2,1,100,100,18,118,118,'F:PD-1')",
            "INSERT INTO tbl_ventad (id_terminal,id_venta,TipDoc,Secuencia,id_articulo,Flag,Cantidad,Precio,Subtotal,Impuestos,Venta) VALUES (904,1,'01',1,'P03R1','P',2,59,100,18,118)"}
            BDTools.UpdateRegistrosS(q)
        Next
        Directory.CreateDirectory(Carpeta)
        TestUi.SinContextoDeVentanas()
    End Sub

    Private Shared Function Dato(q As String) As String
        Return Convert.ToString(Conexion.BuscarDato(q, 0))
    End Function

    Private Shared Function Mensaje() As String
        Return Miembro(Of ToolStripStatusLabel)(PorDefecto(Of Main)(), "LblMensaje").Text
    End Function

    ''' <summary>The register listing series 904 in summary mode, with its only row clicked.</summary>
    Private Shared Function Registro() As RegistrodeVentas
        Dim r As New RegistrodeVentas()
        r.Show()
        r.TxtDesde.Value = Today : r.TxtHasta.Value = Today
        r.TxtIdSerie.Text = "904"
        Llamar(r, "Documentos")
        r.LstDetalle.Items(0).Selected = True
        Llamar(r, "LstDetalle_MouseUp", r.LstDetalle, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        Return r
    End Function

    ''' <summary>A monitor row for 01-904-1, as the outside sender writes it.</summary>
    Private Shared Function FilaMonitor(Optional xml As String = Nothing, Optional cdrZip As Byte() = Nothing) As Long
        BDTools.UpdateRegistrosS("INSERT INTO tbl_monitor_sunat_pe (ruc_emisor, prefijo, tipo_documento, serie, numero, fecha_emision, nombre_archivo, ruta_archivo_xml, cdr_respuesta_base64) VALUES ('" &
            RUC & "','F','01',904,1,NOW(),'" & RUC & "-01-F904-1.xml','" & If(xml, "") & "','" & If(cdrZip Is Nothing, "", Convert.ToBase64String(cdrZip)) & "')")
        Return CLng(Dato("SELECT MAX(id) FROM tbl_monitor_sunat_pe WHERE serie=904"))
    End Function

    ''' <summary>The monitor on today's rows with the row of <paramref name="id"/> selected.</summary>
    Private Shared Function Monitor(id As Long) As MonitorSunat
        Dim m As New MonitorSunat()
        m.Show()
        Dim g As SourceGrid.Grid = Miembro(Of SourceGrid.Grid)(m, "GridDetalle")
        Dim fila As Integer = Enumerable.Range(1, g.RowsCount - 1).First(Function(i) g(i, 0).Value.ToString() = id.ToString())
        g.Selection.Focus(New SourceGrid.Position(fila, 0), True)
        Return m
    End Function

    ' J: "Ver XML y CDR" and "Anular y reemitir (poner en cero)" are enabled on a clicked row, and
    ' the first opens the viewer with the XML and the CDR the monitor holds for the document.
    <Fact>
    Public Sub VerXmlYCdr_HabilitadoYAbreElVisor()
        Dim xml As String = Path.Combine(Carpeta, RUC & "-01-F904-1.xml")
        File.WriteAllText(xml, "<Invoice><ID>F904-1</ID></Invoice>")
        Dim cdr As New MemoryStream()
        Using z As New ZipArchive(cdr, ZipArchiveMode.Create, True), w As New StreamWriter(z.CreateEntry("R-" & RUC & "-01-F904-1.xml").Open())
            w.Write("<ApplicationResponse><ResponseCode>0</ResponseCode></ApplicationResponse>")
        End Using
        FilaMonitor(xml, cdr.ToArray())
        Using r = Registro()
            Assert.True(Miembro(Of Qios.DevSuite.Components.QMenuItem)(r, "mnuAnularReemitir").Enabled)
            Dim ver = Miembro(Of Qios.DevSuite.Components.QMenuItem)(r, "mnuVerXmlCpe")
            Assert.True(ver.Enabled)
            Llamar(r, "mnuVerXmlCpe_MenuItemActivated", ver, Nothing)
        End Using
        Dim visor = Application.OpenForms.OfType(Of FormVisorXmlCpe)().Single()
        Try
            Assert.Equal("XML/CDR 01-904-1", visor.Text)
            Assert.Contains("F904-1", Miembro(Of String)(visor, "_rawXml"))
            Assert.Contains("<ResponseCode>0</ResponseCode>", Miembro(Of String)(visor, "_rawCdr"))
            ' Without the WebView2 runtime (as here) the XML shows as plain text, the CDR on its tab.
            Application.DoEvents()
            Assert.Contains("<ID>F904-1</ID>", Miembro(Of TextBox)(visor, "_txtPlano").Text)
            Clic(visor, "btnCdr_Click")
            Assert.Contains("<ResponseCode>0</ResponseCode>", Miembro(Of TextBox)(visor, "_txtPlano").Text)
        Finally
            visor.Close()
        End Try
    End Sub

    ' A document the monitor does not hold opens no viewer; the status bar says why.
    <Fact>
    Public Sub VerXmlYCdr_SinFilaEnElMonitor_NoAbreVisor()
        Using r = Registro()
            Llamar(r, "mnuVerXmlCpe_MenuItemActivated", Nothing, Nothing)
        End Using
        Assert.Empty(Application.OpenForms.OfType(Of FormVisorXmlCpe)())
        Assert.Contains("NO HAY XML NI CDR PARA ESTE COMPROBANTE", Mensaje())
    End Sub

    ' J: a customer whose open receivables reach its credit limit: Imprimir on its document is
    ' refused with the program's message.
    <Fact>
    Public Sub Imprimir_ClienteEnSuLimite_EsRechazado()
        BDTools.UpdateRegistrosS("CALL sp_Cuentasxcobrar(904, 1, '01')")
        Assert.Equal("Bloqueado", Dato("SELECT Estado FROM vw_creditoutilizado WHERE id_cliente='20690000904'"))
        Using r = Registro()
            Clic(r, "btnPrint_Click")
        End Using
        Assert.Contains("EL CLIENTE HA ALCANZADO EL LÍMITE DE CRÉDITO", Mensaje())
    End Sub

    ' J: Consultar estado en SUNAT on a monitor row, with the SOL user the login reads for the
    ' demo company: the document sent before is answered ACEPTADO and the row records it.
    <Fact>
    Public Sub ConsultarEstado_ConElUsuarioSolDeLaEmpresa_DaElEstado()
        TestUi.UsarCertificadoDePrueba(Carpeta, RUC)
        Declaraciones.ModoSunat = True
        Directory.CreateDirectory(Declaraciones.RutaSunatTempo)
        Using sunat = SunatLocal()
            Assert.True(Invocador.MakeFileXMLSignPrint("01", 904, 1, Invocador.Creararchivo(RUC, "Documentos", ""), False))
            Dim zip As String = New firmadoCE.firmado().SignedXML()
            Assert.True(New SendSunat().SendDocumentEnhanced(zip, Path.ChangeExtension(zip, Nothing) & "_resp.zip"))
            Dim id As Long = FilaMonitor()
            Using m = Monitor(id), r As New Respondedor()
                Clic(m, "btlcpesunat_Click")
                Assert.Equal("ACEPTADO|0", Dato($"SELECT CONCAT(estado_comprobante,'|',codigo_respuesta_sunat) FROM tbl_monitor_sunat_pe WHERE id={id}"))
                Assert.Empty(r.Mensajes.Where(Function(x) x.Contains("Error")))
            End Using
        End Using
    End Sub

    ' SUNAT holds no CDR of a document never sent: the query says so and leaves the row pending.
    <Fact>
    Public Sub ConsultarEstado_DocumentoNoEnviado_SinCdrYFilaPendiente()
        Using sunat = SunatLocal()
            Dim id As Long = FilaMonitor()
            Using m = Monitor(id), r As New Respondedor()
                Clic(m, "btlcpesunat_Click")
                Assert.Contains(r.Mensajes, Function(x) x.Contains("SUNAT no devolvió un CDR"))
            End Using
            Assert.Equal("PENDIENTE", Dato($"SELECT estado_comprobante FROM tbl_monitor_sunat_pe WHERE id={id}"))
        End Using
    End Sub

    ' J: a baja state set in the monitor's grid records the logged-in user.
    <Fact>
    Public Sub EstadoBaja_RegistraAlUsuarioLogueado()
        Dim id As Long = FilaMonitor()
        Using m = Monitor(id)
            Dim g As SourceGrid.Grid = Miembro(Of SourceGrid.Grid)(m, "GridDetalle")
            Dim fila As Integer = g.Selection.ActivePosition.Row
            g(fila, 22).Value = "EXPIRADO"
            Llamar(m, "ActualizarEstadoBajaDesdeCelda", fila, 22)
        End Using
        Assert.Equal("EXPIRADO|admin", Dato($"SELECT CONCAT(estado_baja,'|',usuario_actualizacion) FROM tbl_monitor_sunat_pe WHERE id={id}"))
    End Sub

    ' SOLICITADA on a document SUNAT has not accepted is refused and the row keeps its state.
    <Fact>
    Public Sub EstadoBaja_SolicitadaSinAceptacion_EsRechazada()
        Dim id As Long = FilaMonitor()
        Using m = Monitor(id), r As New Respondedor()
            Dim g As SourceGrid.Grid = Miembro(Of SourceGrid.Grid)(m, "GridDetalle")
            Dim fila As Integer = g.Selection.ActivePosition.Row
            g(fila, 22).Value = "SOLICITADA"
            Llamar(m, "ActualizarEstadoBajaDesdeCelda", fila, 22)
            Assert.Contains(r.Mensajes, Function(x) x.Contains("no está ACEPTADA por SUNAT"))
        End Using
        Assert.Equal("NINGUNO", Dato($"SELECT estado_baja FROM tbl_monitor_sunat_pe WHERE id={id}"))
    End Sub

    ' The summary panel the registers add beside their Fill list (as Registro de guías and de
    ' vouchers lay it out: toolbar on top, list filling the rest) shrinks the list instead of
    ' covering it.
    <Fact>
    Public Sub PanelResumen_ElListadoSeAcortaASuLado()
        Using f As New Form With {.ClientSize = New System.Drawing.Size(800, 500)}
            Dim lst As New ListView With {.Dock = DockStyle.Fill}
            f.Controls.Add(lst)
            f.Controls.Add(New ToolStrip With {.Dock = DockStyle.Top})
            Dim p As Panel = ResumenHelper.ObtenerOcrearPanelResumen(f, lst, 250)
            f.PerformLayout()
            Assert.Equal(550, p.Left)
            Assert.False(lst.Bounds.IntersectsWith(p.Bounds), $"{lst.Bounds} / {p.Bounds}")
        End Using
    End Sub

    ' Repainting the register's dashboard (each list refresh) disposes the one it replaces, down
    ' to its labels, while a label the form keeps in the panel is only taken out.
    <Fact>
    Public Sub PintarDashboard_LiberaElAnteriorYNoLoDelFormulario()
        Using p As New Panel With {.Width = 250}, delForm As New Label()
            p.Controls.Add(delForm)
            Dim secs As New List(Of ResumenHelper.Seccion) From {New ResumenHelper.Seccion With {.Titulo = "Resumen",
                .Items = New List(Of ResumenHelper.KpiItem) From {New ResumenHelper.KpiItem With {.Etiqueta = "Total", .Valor = "1.00"}}}}
            ResumenHelper.PintarDashboard(p, secs)
            Dim anterior As Control = p.Controls(0)
            Dim etiqueta As Control = anterior.Controls(1).Controls(0)
            ResumenHelper.PintarDashboard(p, secs)
            Assert.True(anterior.IsDisposed AndAlso etiqueta.IsDisposed)
            Assert.False(delForm.IsDisposed)
        End Using
    End Sub

    ' The Back icon draws its arrow like every other icon type instead of coming back blank.
    <Fact>
    Public Sub IconoBack_NoSaleEnBlanco()
        Using bmp = IconHelper.GetIcon(IconHelper.IconType.Back, System.Drawing.Color.Black)
            Assert.True(Enumerable.Range(0, 400).Any(Function(i) bmp.GetPixel(i Mod 20, i \ 20).A > 0))
        End Using
    End Sub

    ''' <summary>The SOAP stand-in on the address of the program's own WCF configuration.</summary>
    Private Shared Function SunatLocal() As SunatSoap.SunatSoapServer
        Using c As New SunatStateInvoice.billServiceClient()
            Dim s As New SunatSoap.SunatSoapServer(c.Endpoint.Address.Uri.GetLeftPart(UriPartial.Authority) & "/")
            s.Start()
            Return s
        End Using
    End Function
End Class
