Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

''' <summary>
''' Customers and sales documents of series 901 (invoices F901-45/47/48, receipt B901-46), a signing
''' certificate made here with openssl, and the local SUNAT stand-in on the address the
''' program's own WCF configuration names.
''' </summary>
Public Class ComprobantesSunatFixture
    Implements IDisposable

    Public Const RUC As String = TestDb.RucEmpresa
    Public ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "p03_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Sunat As SunatSoap.SunatSoapServer

    Public Sub New()
        Directory.CreateDirectory(Carpeta)
        TestDb.ConectarEmpresa()
        ' Own series 901, customers and item, so other tests' data is left alone.
        For Each sql As String In {
            "DELETE FROM tbl_ventah WHERE id_terminal=901", "DELETE FROM tbl_ventad WHERE id_terminal=901",
            "DELETE FROM tbl_logsunverificador WHERE serie=901", "DELETE FROM tbl_logsunat WHERE id LIKE '%-_901-%'",
            "DELETE FROM tbl_ventafirmas WHERE id_terminal=901", "DELETE FROM tbl_monitor_sunat_pe WHERE serie=901",
            "INSERT IGNORE INTO tbl_clientes (ruc, id_tipdoc, Nombre, email) VALUES ('20690000002','6','CLIENTE P03 SAC','c@x.pe'), ('46900001','1','JUAN PEREZ','')",
            "INSERT IGNORE INTO tbl_articulos (id, Descripcion, Umedida) VALUES ('P03A1','ARTICULO UNO','01')",
            "INSERT IGNORE INTO tbl_terminales (id, tipdoc, Descripcion) VALUES (901,'01','P03'), (901,'03','P03')",
            "INSERT INTO tbl_ventah (id_terminal,id_venta,TipDoc,Fecha,Hora,FechaHora,id_cliente,Cliente,id_caja,id_condpago,Moneda,SubTotal,SubTotalB,Impuestos,Total,Venta,Comentarios) VALUES " &
                "(901,45,'01',CURDATE(),'10:00:00',NOW(),'20690000002','CLIENTE P03 SAC',7,1,1,100,100,18,118,118,'F:PD-1'), " &
                "(901,46,'03',CURDATE(),'10:05:00',NOW(),'46900001','JUAN PEREZ',7,1,1,50,50,9,59,59,'B:PD-2'), " &
                "(901,47,'01',CURDATE(),'10:10:00',NOW(),'20690000002','CLIENTE P03 SAC',7,1,1,50,50,9,59,59,'F:PD-3'), " &
                "(901,48,'01',CURDATE(),'10:15:00',NOW(),'20690000002','CLIENTE P03 SAC',7,1,1,0,0,0,0,0,'F:PD-4')",
            "INSERT INTO tbl_ventad (id_terminal,id_venta,TipDoc,Secuencia,id_articulo,Flag,Cantidad,Precio,Subtotal,Impuestos,Venta) VALUES " &
                "(901,45,'01',1,'P03A1','P',2,59,100,18,118), (901,46,'03',1,'P03A1','P',1,59,50,9,59), (901,47,'01',1,'P03A1','P',1,59,50,9,59)"}
            BDTools.UpdateRegistrosS(sql)
        Next


        Declaraciones.RucdeEmpresa = RUC
        TestUi.UsarCertificadoDePrueba(Carpeta, RUC)
        Declaraciones.ModoSunat = True
        Directory.CreateDirectory(Declaraciones.RutaSunatTempo)

        Using c As New SunatProduccion.billServiceClient()
            Sunat = New SunatSoap.SunatSoapServer(c.Endpoint.Address.Uri.GetLeftPart(UriPartial.Authority) & "/")
        End Using
        Sunat.Start()
    End Sub

    ''' <summary>Builds the document as the sales register does and signs it; the zip path.</summary>
    Public Function EmitirYFirmar(td As String, numero As Integer) As String
        Dim ruta As String = Invocador.Creararchivo(RUC, "Documentos", "")
        Assert.True(Invocador.MakeFileXMLSignPrint(td, 901, numero, ruta, False))
        Return New firmadoCE.firmado().SignedXML()
    End Function

    Public Function Dato(sql As String) As String
        Return Convert.ToString(Conexion.BuscarDato(sql, 0))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Sunat.Dispose()
    End Sub
End Class

Public Class ComprobantesSunatTests
    Implements IClassFixture(Of ComprobantesSunatFixture)

    Private ReadOnly f As ComprobantesSunatFixture

    Public Sub New(fixture As ComprobantesSunatFixture)
        f = fixture
        TestUi.SinContextoDeVentanas()
    End Sub

    ' An invoice of the sales register is built, signed (the signature verifies with
    ' the certificate), zipped, sent, and its CDR lands in the register's log and the monitor.
    <Fact>
    Public Sub Factura_SeFirmaEnviaYSuCdrLlegaAlMonitor()
        Dim zip As String = f.EmitirYFirmar("01", 45)
        Assert.True(File.Exists(zip), "no zip: " & zip)
        Dim xml As New XmlDocument With {.PreserveWhitespace = True}
        xml.Load(ConstantesDE.Formatos.xmlSignedFilename)
        Dim firma As New SignedXml(xml)
        firma.LoadXml(DirectCast(xml.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)(0), XmlElement))
        Dim cert As New X509Certificate2(Declaraciones.Certificados, Declaraciones.CertPassword)
        Assert.True(firma.CheckSignature(cert, True))
        Assert.Equal("F901-0000045", xml.GetElementsByTagName("ID", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")(0).InnerText)
        ' The item stores its unit's id, as the article form does; the line carries that unit's SUNAT code.
        Assert.Equal("NIU", DirectCast(xml.GetElementsByTagName("InvoicedQuantity", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")(0), XmlElement).GetAttribute("unitCode"))

        Assert.True(New SendSunat().SendDocumentEnhanced(zip, Path.ChangeExtension(zip, Nothing) & "_resp.zip"))
        Assert.Equal("0", f.Dato("SELECT codigo FROM tbl_logsunverificador WHERE tip='01' AND serie=901 AND documento=45"))

        ' The monitor asks SUNAT for the CDR of its row and records the answer.
        BDTools.UpdateRegistrosS("INSERT INTO tbl_monitor_sunat_pe (ruc_emisor, prefijo, tipo_documento, serie, numero, fecha_emision) VALUES ('" & ComprobantesSunatFixture.RUC & "','F','01',901,45,NOW())")
        Dim id As Long = CLng(f.Dato("SELECT MAX(id) FROM tbl_monitor_sunat_pe"))
        Using m As New MonitorSunat()
            Dim t As Type = GetType(MonitorSunat)
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            t.GetMethod("InicializarDataTable", flags).Invoke(m, Nothing)
            Dim tabla As DataTable = DirectCast(t.GetField("monitorTable", flags).GetValue(m), DataTable)
            Dim fila As DataRow = tabla.NewRow()
            fila("id") = id : fila("prefijo") = "F"
            tabla.Rows.Add(fila)
            Assert.True(CBool(t.GetMethod("ConsultarEstadoSunatEnBackground", flags).Invoke(m, New Object() {id})))
        End Using
        Assert.Equal("ACEPTADO|0", f.Dato($"SELECT CONCAT(estado_comprobante,'|',codigo_respuesta_sunat) FROM tbl_monitor_sunat_pe WHERE id={id}"))

        ' The credit-note check (as Registro de ventas calls it) reads the monitor: the accepted
        ' invoice passes without a notice; one the monitor does not hold is "not found".
        Using r As New Respondedor()
            Assert.True(ValidacionComprobanteBase.PuedeEmitirNota(Nothing, "01", "901", "45"))
            Assert.True(r.Mensajes.Count = 0, String.Join(" | ", r.Mensajes))
            Assert.True(ValidacionComprobanteBase.PuedeEmitirNota(Nothing, "01", "901", "99"))
            Assert.True(r.Mensajes.Count = 1 AndAlso r.Mensajes(0).StartsWith("Comprobante no encontrado en el monitor"), String.Join(" | ", r.Mensajes))
        End Using
    End Sub

    ' A document altered after signing is rejected (CDR code above 0): SendSunat reports
    ' False and logs the rejection code.
    <Fact>
    Public Sub DocumentoAlteradoTrasFirmar_EsRechazado()
        Dim zip As String = f.EmitirYFirmar("03", 46)
        Dim xmlPath As String = ConstantesDE.Formatos.xmlSignedFilename
        Dim original As String = File.ReadAllText(xmlPath)
        Assert.Contains("JUAN PEREZ", original)
        File.WriteAllText(xmlPath, original.Replace("JUAN PEREZ", "JUAN PERES"))
        File.Delete(zip)
        Using z As ZipArchive = ZipFile.Open(zip, ZipArchiveMode.Create)
            z.CreateEntryFromFile(xmlPath, Path.GetFileName(xmlPath))
        End Using
        Assert.False(New SendSunat().SendDocumentEnhanced(zip, Path.ChangeExtension(zip, Nothing) & "_resp.zip"))
        Assert.Equal("2335", f.Dato("SELECT codigo FROM tbl_logsunverificador WHERE tip='03' AND serie=901 AND documento=46"))
    End Sub

    ' Sending an accepted document again: SUNAT's fault carries an error detail, which
    ' cls_cdr_Error_cpe parses and SendSunat records as handled (True), with the fault's code.
    <Fact>
    Public Sub ReenvioDeDocumentoAceptado_SeRegistraComoFallaManejada()
        Dim zip As String = f.EmitirYFirmar("01", 47)
        Assert.True(New SendSunat().SendDocumentEnhanced(zip, Path.ChangeExtension(zip, Nothing) & "_resp.zip"))
        Assert.True(New SendSunat().SendDocumentEnhanced(zip, Path.ChangeExtension(zip, Nothing) & "_resp2.zip"))
        Assert.Equal("1033", f.Dato("SELECT codigo FROM tbl_logsunverificador WHERE tip='01' AND serie=901 AND documento=47"))
    End Sub

    ' A document without lines to declare (F901-48) is not written, signed or sent.
    <Fact>
    Public Sub DocumentoSinLineas_NoSeGenera()
        Assert.False(Invocador.MakeFileXMLSignPrint("01", 901, 48, Invocador.Creararchivo(ComprobantesSunatFixture.RUC, "Documentos", ""), False))
    End Sub

    ' Daily summary of a receipt: built and signed by the register, sent with sendSummary,
    ' and its ticket's status is read back as accepted.
    <Fact>
    Public Sub ResumenDiario_TicketConsultadoQuedaAceptado()
        Invocador.ResumenEnviarBoleta("03", 901, 46)
        Dim zip As String = Path.ChangeExtension(ConstantesDE.Formatos.xmlSignedFilename, ".zip")
        Assert.True(File.Exists(zip), "no zip: " & zip)
        Dim nombre As String = Path.GetFileName(zip)
        ' The register's row of the receipt carries the summary's name once the receipt was
        ' sent before (ResumenEnviarBoleta stamps it only on an existing row).
        BDTools.UpdateRegistrosS("UPDATE tbl_logsunverificador SET doc_envio='" & nombre.Substring(0, 29) & "' WHERE tip='03' AND serie=901 AND documento=46")
        Assert.True(New SendSunat().SendResumen(zip, Path.ChangeExtension(zip, Nothing) & "_resp.zip"))
        Dim ticket As String = f.Dato("SELECT ticket FROM tbl_logsunverificador WHERE tip='03' AND serie=901 AND documento=46")
        Assert.False(String.IsNullOrEmpty(ticket))
        Assert.Equal("Aceptado", New SendSunat().GetStatusSunat(ticket, Path.Combine(f.Carpeta, "st.zip"), zip))
    End Sub

    ' A company in SUNAT's test mode (FormaSunat 0) sends to the beta service: its daily summary
    ' goes with sendSummary and the ticket is read back as accepted.
    <Fact>
    Public Sub ModoBeta_ResumenDiarioSeEnviaYSuTicketQuedaAceptado()
        Invocador.ResumenEnviarBoleta("03", 901, 46)
        Dim zip As String = Path.ChangeExtension(ConstantesDE.Formatos.xmlSignedFilename, ".zip")
        Declaraciones.ModoSunat = False
        Try
            Assert.True(New SendSunat().SendResumen(zip, Path.ChangeExtension(zip, Nothing) & "_beta.zip"))
            Dim ticket As String = File.ReadAllText(Path.ChangeExtension(zip, Nothing) & "_beta.txt")
            Assert.Equal("Aceptado", New SendSunat().GetStatusSunat(ticket, Path.Combine(f.Carpeta, "beta.zip"), zip))
        Finally
            Declaraciones.ModoSunat = True
        End Try
    End Sub

    ' A dispatched guide (T901-1) is built by Guias21, signed, sent to the GRE API and its
    ' ticket is read back as accepted. The certificate is first uploaded in "Certificados
    ' digitales" (file and password dialogs); signing then takes it, and its password, from there.
    <Fact>
    Public Sub Guia_SeFirmaEnviaYSuTicketEsAceptado()
        Dim p12 As String = Path.Combine(f.Carpeta, "firma.p12")
        Dim huella As String = New X509Certificate2(p12, "clave123").Thumbprint
        Using c As New CertificadosDigitales(), r As New Respondedor(
                Function(d)
                    Dim hijos = TodosLosControles(d).ToList()
                    If d.Text = "Clave del certificado" Then
                        hijos.OfType(Of Windows.Forms.TextBox)().Single().Text = "clave123"
                        Respondedor.Pulsar(d, "OK")
                    Else
                        hijos.OfType(Of Windows.Forms.ComboBox)().First(Function(x) x.GetType() Is GetType(Windows.Forms.ComboBox) AndAlso x.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown).Text = p12
                        Respondedor.Pulsar(d, "Open")
                    End If
                    Return True
                End Function)
            Llamar(c, "OnSubir", c, EventArgs.Empty)
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Certificado cargado y activado"))
        End Using
        Declaraciones.Certificados = "" : Declaraciones.CertPassword = ""
        Try
            GuiaFirmadaYAceptada()
            Assert.Equal("clave123", Declaraciones.CertPassword)
        Finally
            BDTools.UpdateRegistrosS("DELETE FROM tbl_certificados_digitales WHERE huella='" & huella & "'")
            Declaraciones.Certificados = p12 : Declaraciones.CertPassword = "clave123"
        End Try
    End Sub

    Private Sub GuiaFirmadaYAceptada()
        For Each sql As String In {"DELETE FROM tbl_guiash WHERE id_terminal=901", "DELETE FROM tbl_guiasd WHERE id_terminal=901", "DELETE FROM tbl_monitor_sunat_gre WHERE serie=901",
                "INSERT INTO tbl_transportistas (id, Nombres, Apellidos, Licencia, Identificacion, Tipo) VALUES (901,'ANA','P03','Q9010001','49010001','1') ON DUPLICATE KEY UPDATE Licencia='Q9010001'",
                "INSERT INTO tbl_movilidades (id, Placa, Descripcion, id_chofer) VALUES (901,'P03-901','CAMION P03',901) ON DUPLICATE KEY UPDATE id_chofer=901",
                "INSERT INTO tbl_guiash (id_terminal,id_venta,FechaHora,id_cliente,Cliente,id_almacen,FechaPartida,Estado,DirEntrega,id_chofer,id_camion,id_tipmov) VALUES (901,1,NOW(),'20690000002','CLIENTE P03 SAC',1,CURDATE(),3,0,901,901,'01')",
                "INSERT INTO tbl_guiasd (id_terminal,id_venta,Secuencia,id_articulo,Cantidad) VALUES (901,1,1,'P03A1',2)"}
            BDTools.UpdateRegistrosS(sql)
        Next
        Assert.True(Invocador.MakeFileXMLSignPrint("09", 901, 1, Invocador.Creararchivo(ComprobantesSunatFixture.RUC, "Documentos", ""), False))
        Dim zip As String = Path.ChangeExtension(ConstantesDE.Formatos.xmlSignedFilename, ".zip")
        Assert.EndsWith(ComprobantesSunatFixture.RUC & "-09-T901-0000001.zip", zip)
        Using gre As New SunatGre.SunatGreServer(New Uri(f.Dato("SELECT urlbase FROM tbl_api_gre WHERE id=1")).GetLeftPart(UriPartial.Authority) & "/")
            Try : gre.Start() : Catch : End Try
            Assert.True(New SendGuiasApiSunat().SendGuia("token-p03", 901, 1, zip))
            Dim ticket As String = f.Dato("SELECT ticket FROM tbl_monitor_sunat_gre WHERE serie=901 AND correlativo=1")
            Assert.Contains("""codRespuesta"":""0""", New TicketGuiaApiSunat("token-p03").ConsultarEnvio(ComprobantesSunatFixture.RUC, ticket))
        End Using
    End Sub

    ' The register's commissions and monthly-units modes list series 901's sales: the three
    ' sold lines of F901-45/47 and B901-46, and the day's units of their item (2 + 1 + 1 of
    ' theirs, with those that other tests of this class sold today).
    <Fact>
    Public Sub RegistroDeVentas_ModosComisionesYMensualListanFilas()
        Using r As New RegistrodeVentas()
            r.TxtDesde.Value = Today : r.TxtHasta.Value = Today
            Dim h = r.TxtDesde.Handle : h = r.TxtHasta.Handle
            r.dtModo.SelectedIndex = 2
            r.TxtIdSerie.Text = "901"
            r.TxtIdDocumento.Text = "45,46,47"
            GetType(RegistrodeVentas).GetMethod("Documentos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(r, Nothing)
            Assert.Equal(3, r.LstDetalle.Items.Count)
            r.dtModo.SelectedIndex = 3
            GetType(RegistrodeVentas).GetMethod("Documentos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(r, Nothing)
            Dim vendidas As String = f.Dato("SELECT SUM(d.Cantidad) FROM tbl_ventah h JOIN tbl_ventad d ON d.TipDoc=h.TipDoc AND d.id_terminal=h.id_terminal AND d.id_venta=h.id_venta " &
                                            "WHERE h.TipDoc IN ('01','03') AND h.Estado<>99 AND d.Flag='P' AND d.id_articulo='P03A1' AND h.Fecha=CURDATE()")
            Assert.True(CDec(vendidas) >= 4D)
            Assert.Equal(vendidas, f.Dato("SELECT Unidades FROM tbl_tmpreport2 WHERE id_articulo='P03A1'"))
            Assert.True(r.LstDetalle.Items.Count >= 1)
        End Using
    End Sub
    ' ── Anular y reemitir (poner en cero) ──────────────────────────────

    ''' <summary>An invoice of series 903 as the POS leaves it: issued from an order (sp_pedidotofac_V2) in the open
    ''' cash box, paid in cash (118 with 120), its goods taken out of stock and, on credit, in receivables; the
    ''' outside sender's monitor row says its send was rejected. Returns its number.</summary>
    Private Function FacturaRechazada(Optional condPago As Integer = 1) As Integer
        Dim pedido As Integer = NumeroNuevo()
        Dim p = {Parametro("@p", pedido), Parametro("@c", condPago), Parametro("@t", My.Computer.Name)}
        For Each q As String In {
                "INSERT IGNORE INTO tbl_terminales (id, tipdoc, Descripcion) VALUES (903,'01','P03 F903'), (903,'07','P03 F903')",
                "INSERT INTO tbl_cajah (serie, Usuario, Fecha, Horaa, Estado) SELECT 903,'admin',CURDATE(),CURTIME(),0 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM tbl_cajah WHERE serie=903 AND Estado=0)",
                "REPLACE INTO tbl_imprinters (td, serie, terminal, Impresora, Tipo, Papel, Driver) VALUES ('01',903,@t,'PDF',2,2,0), ('07',903,@t,'PDF',2,2,0)",
                "INSERT INTO tbl_pedidoh (id_terminal,id_venta,FechaHora,id_cliente,Cliente,id_almacen,Estado,TipDoc,Id_condPago,id_vendedor) VALUES (903,@p,NOW(),'20690000002','CLIENTE P03 SAC',1,3,'PD',@c,'admin')",
                "INSERT INTO tbl_pedidod (id_terminal,id_venta,Secuencia,id_articulo,id_padre,Flag,id_tax,Cantidad,Precio,Estado,Inventario) VALUES (903,@p,1,'P03A1','P03A1','P',1,2,59,0,1)"}
            Sql(q, p)
        Next
        Dim doc As Integer = CInt(DatabaseHelper.ExecuteQuery("CALL sp_pedidotofac_V2('01', 903, @p, 0)", Parametro("@p", pedido)).Rows(0)(0))
        p = {Parametro("@p", pedido), Parametro("@c", condPago), Parametro("@r", ComprobantesSunatFixture.RUC), Parametro("@d", doc)}
        For Each q As String In {
                "UPDATE tbl_ventah SET id_caja=(SELECT MAX(id) FROM tbl_cajah WHERE serie=903 AND Estado=0) WHERE TipDoc='01' AND id_terminal=903 AND id_venta=@d",
                "INSERT INTO tbl_pagos VALUES (903,@d,1,118,1,118,120,2,'',1,0,0,'01')",
                "CALL sp_inventario_salida_pedido(903,@p,1,@c,1,'VENTA',903,@d,'01')",
                "CALL sp_Cuentasxcobrar(903,@d,'01')",
                "INSERT INTO tbl_monitor_sunat_pe (ruc_emisor, prefijo, tipo_documento, serie, numero, fecha_emision, estado_firmado, estado_envio_sunat, estado_comprobante, codigo_respuesta_sunat) " &
                "VALUES (@r,'F','01',903,@d,NOW(),'FIRMADO','RECHAZADO','RECHAZADO','2335')"}
            Sql(q, p)
        Next
        Return doc
    End Function

    ''' <summary>The admin (the session's user) with a PIN and the authorization that the reissue asks for; a
    ''' dialog answerer that types that PIN in frmAutorizacion (other dialogs: Yes/OK).</summary>
    Private Shared Function AdminConPin() As Respondedor
        AutorizacionService.GuardarPinUsuario("admin", "9030")
        Sql("INSERT IGNORE INTO tbl_controlaccess (id, id_user, Permiso) VALUES ('AUT_ANULARDOCUMENTO','admin',1)")
        BDTools.SesionAutenticada = True
        TestUi.UsarLogoDePrueba()
        Return New Respondedor(Function(dlg)
                                   If TypeOf dlg IsNot frmAutorizacion Then Return False
                                   For Each d As Char In "9030" : Llamar(dlg, "Digito", d.ToString()) : Next
                                   Llamar(dlg, "Validar")
                                   Return True
                               End Function)
    End Function

    ''' <summary>Registro de ventas → "Anular y reemitir (poner en cero)" on the document, answered by the admin.
    ''' Returns the messages shown and, last, the status bar's text.</summary>
    Private Function ReemitirDesdeElRegistro(td As String, numero As Integer) As List(Of String)
        Using r As New RegistrodeVentas(), resp As Respondedor = AdminConPin()
            r.TxtDesde.Value = Today : r.TxtHasta.Value = Today
            Dim h = r.TxtDesde.Handle : h = r.TxtHasta.Handle
            h = r.LstDetalle.Handle
            r.dtModo.SelectedIndex = 0 : r.TxtIdSerie.Text = "903" : r.TxtIdDocumento.Text = numero.ToString()
            Llamar(r, "Documentos")
            r.LstDetalle.Items.Cast(Of Windows.Forms.ListViewItem)().Single(Function(i) i.Text = td).Selected = True
            Llamar(r, "AnularYReemitir")
            resp.Mensajes.Add(Miembro(Of Windows.Forms.ToolStripStatusLabel)(PorDefecto(Of Main)(), "LblMensaje").Text)
            Return resp.Mensajes
        End Using
    End Function

    ''' <summary>Monitor SUNAT → "♻ Anular y reemitir" on the document's row, answered by the admin. Returns the
    ''' monitor's status line.</summary>
    Private Function ReemitirDesdeElMonitor(td As String, numero As Integer) As String
        Dim id As String = f.Dato($"SELECT id FROM tbl_monitor_sunat_pe WHERE tipo_documento='{td}' AND serie=903 AND numero={numero}")
        Using m As New MonitorSunat()
            m.Show()
            Dim tabla = Miembro(Of DataTable)(m, "monitorTable")
            Dim grid As Object = Miembro(m, "GridDetalle")
            grid.Selection.Focus(Activator.CreateInstance(grid.GetType().Assembly.GetType("SourceGrid.Position"), tabla.Rows.IndexOf(tabla.Select("id=" & id)(0)) + 1, 2), True)
            Using AdminConPin()
                Clic(m, "btnAnularReemitir_Click")
            End Using
            Return Miembro(Of Windows.Forms.Label)(m, "lblStatus").Text
        End Using
    End Function

    ''' <summary>The jobs the CUPS queue PDF has taken so far.</summary>
    Private Shared Function TrabajosEnCola() As Integer
        Using lpstat = Process.Start(New ProcessStartInfo("lpstat", "-W all -o PDF") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return lpstat.StandardOutput.ReadToEnd().Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Length
        End Using
    End Function

    ' A rejected invoice is put in zero and replaced with the series' next number, the same lines,
    ' payment and cash box; its goods come back and go out again, and the replacement's ticket prints.
    <Fact>
    Public Sub AnularYReemitir_DesdeElRegistro_ReemplazaLaFacturaRechazadaYLaImprime()
        Dim doc As Integer = FacturaRechazada()
        Dim stock As String = f.Dato("SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen=1 AND id_articulo='P03A1'")
        Dim trabajos As Integer = TrabajosEnCola()

        Dim mensajes = ReemitirDesdeElRegistro("01", doc)

        Dim nuevo As Integer = doc + 1
        Assert.EndsWith($"REEMITIDO. NUEVO N° 903-{nuevo:000000}.", mensajes.Last())
        Assert.Contains(mensajes, Function(m) m.Contains("Se PONDRÁ EN CERO el comprobante 01 903-" & doc))
        Assert.Equal("99|0.00|0", f.Dato($"SELECT CONCAT(Estado,'|',Venta,'|',(SELECT COUNT(*) FROM tbl_pagos WHERE TipDoc='01' AND id_terminal=903 AND Id_venta={doc})) FROM tbl_ventah WHERE TipDoc='01' AND id_terminal=903 AND id_venta={doc}"))
        Assert.Equal($"{Today:yyyy-MM-dd}|118.00|1|P03A1 2.000 118.00", f.Dato($"SELECT CONCAT(h.Fecha,'|',h.Venta,'|',h.id_caja=o.id_caja,'|',GROUP_CONCAT(d.id_articulo,' ',d.Cantidad,' ',d.Venta)) FROM tbl_ventah h JOIN tbl_ventad d ON d.TipDoc=h.TipDoc AND d.id_terminal=h.id_terminal AND d.id_venta=h.id_venta JOIN tbl_ventah o ON o.TipDoc='01' AND o.id_terminal=903 AND o.id_venta={doc} WHERE h.TipDoc='01' AND h.id_terminal=903 AND h.id_venta={nuevo}"))
        Assert.Equal("1|118.00000|120.00000", f.Dato($"SELECT CONCAT(id_tpago,'|',Pago,'|',Dinero) FROM tbl_pagos WHERE TipDoc='01' AND id_terminal=903 AND Id_venta={nuevo}"))
        Assert.Equal("ANULADO", f.Dato($"SELECT estado_comprobante FROM tbl_monitor_sunat_pe WHERE tipo_documento='01' AND serie=903 AND numero={doc}"))
        ' Back in under the original and out again under the replacement: the stock is as before.
        Assert.Equal("Ingreso 2.0000|Salida 2.0000", f.Dato($"SELECT GROUP_CONCAT(h.ClaseMov,' ',d.Cantidad ORDER BY h.ClaseMov SEPARATOR '|') FROM tbl_inventah h JOIN tbl_inventad d ON d.id_almacen=h.id_almacen AND d.ClaseMov=h.ClaseMov AND d.Voucher=h.Voucher WHERE h.Referencia1 IN ('01 903-{doc:000000}','01 903-{nuevo:000000}') AND h.Usuario='admin'"))
        Assert.Equal(stock, f.Dato("SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen=1 AND id_articulo='P03A1'"))
        ' The replacement's ticket went to the printer and its PDF was written.
        Assert.Single(Directory.GetFiles(Path.Combine(Path.GetTempPath(), "ReemisionTickets"), $"*-01-F903-{nuevo:0000000}.pdf"))
        Assert.Equal(trabajos + 1, TrabajosEnCola())
    End Sub

    ' From Monitor SUNAT: a rejected credit note is reissued with the next note number; its link to
    ' the invoice and its receivable move to the new number, and the new note prints.
    <Fact>
    Public Sub AnularYReemitir_NotaDeCredito_SusEfectosPasanAlNuevoNumero()
        Dim factura As Integer = FacturaRechazada(condPago:=2)
        Dim nota As Integer = CInt(f.Dato($"CALL sp_ncreditoanula('01', 903, {factura}, '01-ANULACION')"))
        Sql($"CALL sp_Cuentasxcobrar(903, {nota}, '07')")
        Sql($"INSERT INTO tbl_monitor_sunat_pe (ruc_emisor, prefijo, tipo_documento, serie, numero, fecha_emision, estado_firmado, estado_envio_sunat, estado_comprobante) VALUES ('{ComprobantesSunatFixture.RUC}','F','07',903,{nota},NOW(),'FIRMADO','RECHAZADO','RECHAZADO')")

        Dim estado As String = ReemitirDesdeElMonitor("07", nota)

        Dim nueva As Integer = CInt(f.Dato("SELECT MAX(id_venta) FROM tbl_ventah WHERE TipDoc='07' AND id_terminal=903"))
        Assert.Equal($"✓ 07 903-{nota} anulado y reemitido como 07 903-{nueva}", estado)
        Assert.Equal("99|0.00", f.Dato($"SELECT CONCAT(Estado,'|',Venta) FROM tbl_ventah WHERE TipDoc='07' AND id_terminal=903 AND id_venta={nota}"))
        Assert.Equal($"118.00|F903-{factura:00000000}:01-ANULACION", f.Dato($"SELECT CONCAT(Venta,'|',Comentarios) FROM tbl_ventah WHERE TipDoc='07' AND id_terminal=903 AND id_venta={nueva}"))
        Assert.Equal($"{factura}|{factura}|{factura}", f.Dato($"SELECT CONCAT((SELECT docuo FROM tbl_ventanc WHERE td='07' AND serie=903 AND docu={nueva}),'|',(SELECT correlativoo FROM tbl_ncfactor WHERE td='07' AND serie=903 AND correlativo={nueva}),'|',(SELECT NumeroAnterior FROM tbl_flujodocumentos WHERE TipDoc='07' AND SerieDoc=903 AND NumeroDoc={nueva}))"))
        Assert.Equal("-118.00|0", f.Dato($"SELECT CONCAT(Total,'|',(SELECT COUNT(*) FROM tbl_cuentasxcobrarh WHERE tipdoc='07' AND id_terminal=903 AND id_venta={nota})) FROM tbl_cuentasxcobrarh WHERE tipdoc='07' AND id_terminal=903 AND id_venta={nueva}"))
        Assert.Single(Directory.GetFiles(Path.Combine(Path.GetTempPath(), "ReemisionTickets"), $"*-07-F903-{nueva:0000000}.pdf"))
    End Sub

    ' What the reissue rests on: a document SUNAT accepted is not reissued locally (a credit note is due), and one
    ' already put in zero is refused by the routine, which leaves the series as it was.
    <Fact>
    Public Sub AnularYReemitir_AceptadoSeBloqueaYYaAnuladoSeRechaza()
        Dim doc As Integer = FacturaRechazada()
        Sql($"UPDATE tbl_monitor_sunat_pe SET estado_envio_sunat='ACEPTADO', estado_comprobante='ACEPTADO' WHERE tipo_documento='01' AND serie=903 AND numero={doc}")
        Assert.StartsWith("Este comprobante fue ACEPTADO por SUNAT", ReemisionLocal.MotivoBloqueoReemision("01", 903, doc))

        Sql($"UPDATE tbl_ventah SET Estado=99 WHERE TipDoc='01' AND id_terminal=903 AND id_venta={doc}")
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() ReemisionLocal.EjecutarReemision("01", 903, doc, "admin"))
        Assert.Contains("ya está anulado", ex.Message)
        Assert.Equal("0", f.Dato($"SELECT COUNT(*) FROM tbl_ventah WHERE TipDoc='01' AND id_terminal=903 AND id_venta>{doc}"))
    End Sub

    ' An invoice and a receipt with a gifted line (flag B): the total without tax is the net
    ' amount, the free-operations subtotal is the gift's net value, and the gifted line has a unit
    ' price of 0 with its value as referential price.
    <Fact>
    Public Sub ComprobanteConLineaGratuita_TotalesYPrecioReferencial()
        For Each v In {New With {.Td = "01", .Nro = 49, .Cli = "20690000002"}, New With {.Td = "03", .Nro = 50, .Cli = "46900001"}}
            BDTools.UpdateRegistrosS($"INSERT INTO tbl_ventah (id_terminal,id_venta,TipDoc,Fecha,Hora,FechaHora,id_cliente,Cliente,id_caja,id_condpago,Moneda,SubTotal,SubTotalB,Impuestos,Total,Venta,Comentarios) VALUES (901,{v.Nro},'{v.Td}',CURDATE(),'10:20:00',NOW(),'{v.Cli}','CLIENTE P03',7,1,1,100,100,18,118,118,'X:PD-5')")
            BDTools.UpdateRegistrosS($"INSERT INTO tbl_ventad (id_terminal,id_venta,TipDoc,Secuencia,id_articulo,Flag,Cantidad,Precio,Subtotal,Impuestos,Venta) VALUES (901,{v.Nro},'{v.Td}',1,'P03A1','P',2,59,100,18,118), (901,{v.Nro},'{v.Td}',2,'P03A1','B',1,11.8,0,0,0)")
            f.EmitirYFirmar(v.Td, v.Nro)
            Dim xml As New XmlDocument()
            xml.Load(ConstantesDE.Formatos.xmlSignedFilename)
            Dim ns As New XmlNamespaceManager(xml.NameTable)
            ns.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
            ns.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
            Dim monto = Function(ruta As String) Decimal.Parse(xml.SelectSingleNode(ruta, ns).InnerText, Globalization.CultureInfo.InvariantCulture)
            Assert.Equal(100D, monto("/*/cac:LegalMonetaryTotal/cbc:TaxExclusiveAmount"))
            Assert.Equal(10D, monto("/*/cac:TaxTotal/cac:TaxSubtotal[cac:TaxCategory/cac:TaxScheme/cbc:ID='9996']/cbc:TaxableAmount"))
            Assert.Equal(0D, monto("/*/cac:InvoiceLine[2]/cac:Price/cbc:PriceAmount"))
            Assert.Equal(11.8D, monto("/*/cac:InvoiceLine[2]/cac:PricingReference/cac:AlternativeConditionPrice/cbc:PriceAmount"))
        Next
    End Sub

    ' Receipts not made from an order (comentarios empty, or without "Pedido:serie-número") are
    ' built and signed; their type 99 related document reads "Ninguno", as on invoices.
    <Fact>
    Public Sub BoletaSinPedidoEnComentarios_SeGeneraYFirma()
        For Each v In {New With {.Nro = 52, .Com = ""}, New With {.Nro = 53, .Com = "VENTA DIRECTA"}}
            BDTools.UpdateRegistrosS($"INSERT INTO tbl_ventah (id_terminal,id_venta,TipDoc,Fecha,Hora,FechaHora,id_cliente,Cliente,id_caja,id_condpago,Moneda,SubTotal,SubTotalB,Impuestos,Total,Venta,Comentarios) VALUES (901,{v.Nro},'03',CURDATE(),'10:40:00',NOW(),'46900001','JUAN PEREZ',7,1,1,50,50,9,59,59,'{v.Com}')")
            BDTools.UpdateRegistrosS($"INSERT INTO tbl_ventad (id_terminal,id_venta,TipDoc,Secuencia,id_articulo,Flag,Cantidad,Precio,Subtotal,Impuestos,Venta) VALUES (901,{v.Nro},'03',1,'P03A1','P',1,59,50,9,59)")
            f.EmitirYFirmar("03", v.Nro)
            Dim xml As New XmlDocument()
            xml.Load(ConstantesDE.Formatos.xmlSignedFilename)
            Dim ns As New XmlNamespaceManager(xml.NameTable)
            ns.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
            ns.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
            Assert.Equal("Ninguno", xml.SelectSingleNode("/*/cac:AdditionalDocumentReference[cbc:DocumentTypeCode='99']/cbc:ID", ns).InnerText)
        Next
    End Sub

    ' Voiding an invoice of a company whose name holds "&": the notice stays XML and is signed.
    <Fact>
    Public Sub BajaDeFactura_NombreDeEmpresaConAmpersandSeFirma()
        Dim nombre As String = f.Dato("SELECT Nombre FROM tbl_empresa")
        BDTools.UpdateRegistrosS("INSERT INTO tbl_ventah (id_terminal,id_venta,TipDoc,Fecha,Hora,FechaHora,id_cliente,Cliente,id_caja,id_condpago,Moneda,SubTotal,Impuestos,Total,Venta,Estado,Comentarios) VALUES " &
                                 "(901,51,'01',CURDATE(),'10:30:00',NOW(),'20690000002','CLIENTE P03 SAC',7,1,1,50,9,59,59,99,'F:PD-7')")
        Try
            BDTools.UpdateRegistrosS("UPDATE tbl_empresa SET Nombre='EMPRESA DEMO & CIA S.A.C.'")
            ' The notice's name repeats once the database is loaded again: an earlier run's files go first.
            For Each viejo In Directory.GetFiles(ConstantesDE.Formatos.RutaSunatInbox, "*-RA-*") : File.Delete(viejo) : Next
            Dim inicio As Date = Date.Now.AddSeconds(-1)
            ConstantesDE.Formatos.xmlSignedFilename = ""
            Declaraciones.FechaEMitida = Date.Today
            Invocador.EnviarBajaFactura("01", 901, 51)
            Dim firmado As String = ConstantesDE.Formatos.xmlSignedFilename.Replace("\"c, Path.DirectorySeparatorChar)
            Dim zip As String = Path.ChangeExtension(firmado, ".zip")
            Assert.True(File.Exists(zip) AndAlso File.GetLastWriteTime(zip) >= inicio, "sin zip firmado: " & firmado)
            Assert.Contains("<cbc:RegistrationName>EMPRESA DEMO &amp; CIA S.A.C.</cbc:RegistrationName>", File.ReadAllText(firmado))
        Finally
            BDTools.UpdateRegistrosS("UPDATE tbl_empresa SET Nombre='" & nombre.Replace("'", "''") & "'")
        End Try
    End Sub

    ' A receipt stuck in sending for 5 days and just checked in SUNAT stays blocked, and the
    ' message says why (receipts go through their daily summary).
    <Fact>
    Public Sub AnularYReemitir_BoletaEstancadaYVerificadaDiceElMotivo()
        Dim doc As Integer = NumeroNuevo()
        Sql($"INSERT INTO tbl_monitor_sunat_pe (ruc_emisor, prefijo, tipo_documento, serie, numero, fecha_emision, estado_firmado, estado_envio_sunat, estado_comprobante) VALUES ('{ComprobantesSunatFixture.RUC}','B','03',903,{doc},NOW() - INTERVAL 5 DAY,'FIRMADO','ENVIADO','PENDIENTE')")
        ReemisionLocal.MarcarVerificadoSinCdr("03", 903, doc)
        Assert.Contains("Las boletas en proceso de envío no se pueden liberar", ReemisionLocal.MotivoBloqueoReemision("03", 903, doc))
    End Sub
End Class
