Imports System.IO
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Public Class CobrarCaja
    Dim MetodoPago As Integer = 0
    WithEvents tp As RadioButton
    Dim ActivaTecla As Boolean = False
    Dim DocImpreso As Boolean = False
    ' Lista local con el detalle de pagos capturados para este pedido
    Private LstPagos As ListView
    Private LblPagosTit As Label
    ' Cuando se abre siguiendo el medio de pago elegido en la mesa, llega la preselección
    Private _cargandoMetodos As Boolean = False
    Private _preMetodo As Integer = 0
    ' True cuando el usuario confirmó que el resto se cobrará en efectivo (cobro mixto)
    Private _efectivoConfirmado As Boolean = False
    ' Latido que mantiene vigente el bloqueo del pedido mientras esta ventana de cobro está abierta
    Private WithEvents _latidoLock As New Timer With {.Interval = 90000}
    Private _preMetodoNombre As String = ""
    ' Etiqueta del medio elegido cuando el cobro se hace bajo ese medio único (redibujo compacto)
    Private LblMedioSel As Label
    Dim Salta As Boolean = False
    Dim Escapa As Integer = 0
    Dim CuentaChar As Integer = 0

    Public Sub LoadPayments(metodoID As Integer, Optional nombre As String = "")
        _preMetodo = metodoID
        _preMetodoNombre = nombre
    End Sub

    ' Cuando el cobro se hace bajo un solo medio elegido en la mesa, el formulario se compacta:
    ' se oculta el selector de medios, se muestra una cabecera con el comprobante y el medio
    ' elegido, y abajo los botones Guardar y emitir, Anotar y Salir.
    Private Sub CompactarParaMedioUnico(nombre As String)
        pan_pag.Visible = False

        Dim azul As Color = Color.FromArgb(33, 73, 117)
        Dim verde As Color = Color.FromArgb(39, 174, 96)
        Dim gris As Color = Color.FromArgb(90, 94, 100)
        Dim anchoF As Integer = 560
        Dim mg As Integer = 18

        FormBorderStyle = FormBorderStyle.FixedDialog ' sin botones estirar/minimizar
        BackColor = Color.White

        ' El panel azul del formulario ya dice si es factura o boleta: se oculta la etiqueta chica
        LblTipDoc.Visible = False
        LblSerie.Visible = False
        LblCorrela.Visible = False
        If LblMedioSel IsNot Nothing Then LblMedioSel.Visible = False

        ' Cabecera: documento a generar a la izquierda, sello verde con el medio elegido a la derecha
        Dim cab As New Panel With {.Location = New Point(0, 0), .Size = New Size(anchoF, 72), .BackColor = azul}
        Dim lblTD As New Label With {.Text = If(LblTipDoc.Text.Trim.Length > 0, LblTipDoc.Text, "COMPROBANTE"), .ForeColor = Color.White, .Font = New Font("Segoe UI", 13.5!, FontStyle.Bold), .Location = New Point(mg, 13), .AutoSize = False, .Size = New Size(320, 28)}
        Dim lblNum As New Label With {.Text = "Serie " & LblSerie.Text & "     N° " & LblCorrela.Text, .ForeColor = Color.FromArgb(198, 214, 236), .Font = New Font("Segoe UI Semibold", 10.0!), .Location = New Point(mg, 42), .AutoSize = False, .Size = New Size(320, 20)}
        Dim lblM As New Label With {.Text = nombre.ToUpper, .ForeColor = Color.White, .BackColor = verde, .Font = New Font("Segoe UI Semibold", 9.5!, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleCenter, .AutoSize = False, .Size = New Size(170, 30), .Location = New Point(anchoF - 170 - mg, 21)}
        cab.Controls.AddRange(New Control() {lblTD, lblNum, lblM})
        Controls.Add(cab)
        cab.BringToFront()

        ' Abono / Pago
        Label13.SetBounds(mg, 96, 110, 26)
        Label13.Text = "Abono / Pago"
        Label13.Font = New Font("Segoe UI Semibold", 9.5!)
        Label13.ForeColor = gris
        TxtPago.SetBounds(mg, 122, 210, 42)
        TxtPago.Font = New Font("Segoe UI", 18.0!, FontStyle.Bold)
        TxtPago.TextAlign = HorizontalAlignment.Right
        TxtPago.BorderStyle = BorderStyle.FixedSingle

        ' Saldo a pagar (monto grande a la derecha)
        Label5.SetBounds(300, 100, 130, 20)
        Label5.Text = "Saldo a pagar"
        Label5.Font = New Font("Segoe UI Semibold", 9.5!)
        Label5.ForeColor = gris
        Label5.TextAlign = ContentAlignment.MiddleRight
        LblSaldo.SetBounds(300, 120, anchoF - 300 - mg, 42)
        LblSaldo.Font = New Font("Segoe UI", 22.0!, FontStyle.Bold)
        LblSaldo.ForeColor = azul
        LblSaldo.TextAlign = ContentAlignment.MiddleRight

        ' Monto total y Vuelto / Cambio
        Label10.SetBounds(mg, 176, 110, 20)
        Label10.Font = New Font("Segoe UI", 8.5!)
        Label10.ForeColor = gris
        LblTotal.SetBounds(mg + 110, 174, 130, 24)
        LblTotal.Font = New Font("Segoe UI Semibold", 11.0!)
        LblTotal.ForeColor = gris
        LblTotal.TextAlign = ContentAlignment.MiddleLeft
        Label11.SetBounds(300, 176, 110, 20)
        Label11.Font = New Font("Segoe UI", 8.5!)
        Label11.ForeColor = gris
        Label11.TextAlign = ContentAlignment.MiddleRight
        LblVuelto.SetBounds(410, 174, anchoF - 410 - mg, 24)
        LblVuelto.Font = New Font("Segoe UI Semibold", 11.0!)
        LblVuelto.ForeColor = gris
        LblVuelto.TextAlign = ContentAlignment.MiddleRight

        ' Nro. operación / referencia (para tarjeta/POS)
        Label14.SetBounds(mg, 210, 120, 22)
        Label14.Font = New Font("Segoe UI Semibold", 9.0!)
        Label14.ForeColor = gris
        TxtCardnumber.SetBounds(mg + 120, 210, anchoF - (mg + 120) - mg, 24)
        TxtCardnumber.BorderStyle = BorderStyle.FixedSingle

        ' Pagos registrados (lista interna del proceso de cobranza)
        LblPagosTit.SetBounds(mg, 246, anchoF - 2 * mg, 18)
        LblPagosTit.Font = New Font("Segoe UI Semibold", 9.0!)
        LblPagosTit.ForeColor = gris
        LstPagos.SetBounds(mg, 268, anchoF - 2 * mg, 128)
        LstPagos.BorderStyle = BorderStyle.FixedSingle
        LstPagos.GridLines = False
        If LstPagos.Columns.Count >= 3 Then
            LstPagos.Columns(0).Width = 228
            LstPagos.Columns(1).Width = 150
            LstPagos.Columns(2).Width = 120
        End If

        ' Botones: Guardar y emitir | Anotar (cobra sin comprobante) | Salir
        Dim sep As Integer = 12
        Dim botW As Integer = (anchoF - 2 * mg - sep * 2) \ 3
        CmdGuardar.Text = "Guardar y emitir"
        EstiloBotonCobro(CmdGuardar, verde, Color.White)
        CmdGuardar.SetBounds(mg, 414, botW, 50)
        Dim cmdAno As New Button With {.Text = "Anotar", .Name = "CmdAnotar"}
        EstiloBotonCobro(cmdAno, Color.FromArgb(191, 130, 20), Color.White)
        cmdAno.SetBounds(mg + botW + sep, 414, botW, 50)
        AddHandler cmdAno.Click, AddressOf SoloCobrar_Click
        Controls.Add(cmdAno)
        cmdAno.BringToFront()
        EstiloBotonCobro(CmdSalir, Color.FromArgb(231, 76, 60), Color.White)
        CmdSalir.SetBounds(mg + (botW + sep) * 2, 414, botW, 50)

        If Val(TxtPago.Text) <= 0 AndAlso Conexion.SaldoPago > 0 Then
            TxtPago.Text = Format(Conexion.SaldoPago, "##,##0.00")
        End If

        ClientSize = New Size(anchoF, 480)
        TxtPago.Focus()
    End Sub

    Private Sub EstiloBotonCobro(b As Button, fondo As Color, texto As Color)
        b.Image = Nothing
        b.FlatStyle = FlatStyle.Flat
        b.FlatAppearance.BorderSize = 0
        b.FlatAppearance.MouseOverBackColor = ControlPaint.Light(fondo, 0.15)
        b.FlatAppearance.MouseDownBackColor = ControlPaint.Dark(fondo, 0.05)
        b.BackColor = fondo
        b.ForeColor = texto
        b.Font = New Font("Segoe UI Semibold", 11.5!, FontStyle.Bold)
        b.TextAlign = ContentAlignment.MiddleCenter
        b.Cursor = Cursors.Hand
    End Sub

    Private Sub RedondearControl(c As Control, radio As Integer)
        Try
            Dim r As Integer = Math.Max(2, radio)
            Dim d As Integer = r * 2
            Dim ruta As New Drawing2D.GraphicsPath()
            ruta.AddArc(0, 0, d, d, 180, 90)
            ruta.AddArc(c.Width - d - 1, 0, d, d, 270, 90)
            ruta.AddArc(c.Width - d - 1, c.Height - d - 1, d, d, 0, 90)
            ruta.AddArc(0, c.Height - d - 1, d, d, 90, 90)
            ruta.CloseFigure()
            c.Region = New Region(ruta)
        Catch
        End Try
    End Sub

    ' Selecciona el botón-radio del medio elegido (si está disponible y no se usó todavía)
    Private Function PreseleccionarMetodo(metodoID As Integer) As Boolean
        For Each ctrl As Control In pan_pag.Controls
            Dim rb = TryCast(ctrl, RadioButton)
            If rb IsNot Nothing AndAlso Val(rb.Tag) = metodoID Then
                If rb.Checked Then
                    MetodoPago = metodoID
                    If metodoID > 1 Then
                        TxtCardnumber.Enabled = True
                        TxtCardnumber.BackColor = Color.Yellow
                    End If
                    TxtPago.Enabled = True
                    TxtPago.Text = LblSaldo.Text
                    MostrarDetalleCobranza(True)
                    If metodoID > 1 Then
                        TxtCardnumber.Focus()
                    Else
                        TxtPago.Focus()
                        TxtPago.SelectAll()
                    End If
                Else
                    rb.Checked = True
                End If
                Return True
            End If
        Next
        Return False
    End Function

    ' Garantiza que exista el padre que recibe los pagos captados (tbl_pagosp): se crea aquí
    ' mismo por compatibilidad con instalaciones nuevas. Si ya existe no se toca nada.
    Private Sub EnsurePagospTable()
        Try
            BDTools.UpdateRegistrosS("CREATE TABLE IF NOT EXISTS tbl_pagosp (" &
                "id_terminal int(11) NOT NULL,Id_venta int(11) NOT NULL,Secuencia int(11) NOT NULL," &
                "Monto decimal(20,5) NOT NULL DEFAULT 0,id_tpago int(11) NOT NULL DEFAULT 0," &
                "Pago decimal(20,5) NOT NULL DEFAULT 0,Dinero decimal(20,5) NOT NULL DEFAULT 0," &
                "Cambio decimal(20,5) NOT NULL DEFAULT 0,Referencia text NULL,id_moneda int(11) NOT NULL DEFAULT 0," &
                "ME decimal(20,5) NOT NULL DEFAULT 0,TC decimal(20,5) NOT NULL DEFAULT 0," &
                "TipDoc char(2) NOT NULL DEFAULT 'TK',Forma char(10) NOT NULL DEFAULT 'Normal'," &
                "Corre char(50) NOT NULL DEFAULT '',PRIMARY KEY (id_terminal,Secuencia,Id_venta,TipDoc)) ENGINE=InnoDB DEFAULT CHARSET=latin1")
        Catch ex As Exception
            BDTools.UpdateRegistrosS("insert into tbl_eventos (Evento) values('Pagos: no se pudo crear tbl_pagosp: " & ex.Message.Replace("'", " ") & "')")
        End Try
    End Sub

    ' Cinturón para instalaciones que actualizaron sin correr el instalador: crea el
    ' procedimiento de consolidación del arqueo si aún no existe. Si el servidor no permite
    ' CREATE OR REPLACE desde conexiones de app, reintenta con DROP IF EXISTS + CREATE.
    Private Shared _spConsolidadoListo As Boolean = False
    Private Sub EnsureCajaConsolidadoSP()
        If _spConsolidadoListo Then Exit Sub
        Try
            Dim cuerpo As String = "CREATE OR REPLACE PROCEDURE sp_caja_consolidado(IN pSerie INT, IN pPedido INT, IN pTip CHAR(2)) BEGIN " & _
                "  DECLARE vCaja INT DEFAULT 0;   DECLARE vSec INT DEFAULT 0; " & _
                "  START TRANSACTION; " & _
                "  SELECT id INTO vCaja FROM tbl_cajah WHERE estado=0 AND serie=pSerie ORDER BY id DESC LIMIT 1 FOR UPDATE; " & _
                "  IF IFNULL(vCaja,0) > 0 THEN " & _
                "    IF NOT EXISTS(SELECT 1 FROM tbl_cajad WHERE id=vCaja AND Tipo=CAST(pTip AS BINARY) AND Serie=pSerie AND Documento=pPedido) THEN " & _
                "      SELECT IFNULL(MAX(sec),0) INTO vSec FROM tbl_cajad WHERE id=vCaja; " & _
                "      SET @rn := 0; " & _
                "      INSERT INTO tbl_cajad (id, sec, id_tipmov, Tipo, Serie, Documento, Monto, id_medio, referencia, flag, usuario_creacion) " & _
                "      SELECT vCaja, vSec + (@rn := @rn + 1), 0, pTip, pSerie, pPedido, t.monto, t.id_tpago, " & _
                "             CONCAT('PEDIDO ', LPAD(pSerie,3,'0'), '-', LPAD(pPedido,6,'0'), ' (consolidado)'), 'A', " & _
                "             IFNULL(@app_user, USER()) " & _
                "      FROM (SELECT id_tpago, SUM(Pago) monto FROM tbl_pagosp " & _
                "            WHERE id_terminal=pSerie AND Id_venta=pPedido AND tipdoc=CAST(pTip AS BINARY) AND id_tpago<>0 GROUP BY id_tpago) t; " & _
                "    END IF; " & _
                "  END IF; " & _
                "  COMMIT; END"
            BDTools.UpdateRegistrosS(cuerpo)

            Dim existe As Func(Of Boolean) = Function() Val(Conexion.BuscarDato("select count(*) from information_schema.routines where routine_schema=database() and routine_name='sp_caja_consolidado'", 0) & "") >= 1
            If Not existe() Then
                BDTools.UpdateRegistrosS("DROP PROCEDURE IF EXISTS sp_caja_consolidado")
                BDTools.UpdateRegistrosS(cuerpo.Replace("CREATE OR REPLACE PROCEDURE", "CREATE PROCEDURE"))
            End If
            _spConsolidadoListo = existe()
        Catch ex As Exception
            BDTools.UpdateRegistrosS("insert into tbl_eventos (Evento) values('Pagos: no se pudo crear sp_caja_consolidado: " & ex.Message.Replace("'", " ") & "')")
        End Try
    End Sub

    ' Dibuja un botón-radio por cada medio de pago activo (el cupón sólo si hay cupones vigentes)
    Public Sub MetodosLoad(Optional autoSeleccionar As Boolean = True)
        Dim ds As New DataSet
        ds = BDTools.CargaDS("Select id, descripcion from tbl_metodos where estado=1 AND GRUPO=0   AND (id <> " & CuponService.MEDIO_CUPON & " OR EXISTS(        SELECT 1 FROM tbl_cuponh WHERE Estado=0 AND (Vencimiento IS NULL OR Vencimiento>=CURDATE()))) order by descripcion")
        pan_pag.Controls.Clear()
        Dim primero As RadioButton = Nothing
        Dim efectivo As RadioButton = Nothing
        Dim elegido As RadioButton
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                tp = New RadioButton
                tp.Name = "opt" & ds.Tables(0).Rows(i)(0).ToString
                tp.Tag = ds.Tables(0).Rows(i)(0).ToString
                tp.Text = ds.Tables(0).Rows(i)(1).ToString
                tp.Size = New Size(175, 49)
                tp.TabIndex = i
                tp.UseVisualStyleBackColor = True
                With DocumentoEmis.Lstorden.ColumnHeadersDefaultCellStyle
                    tp.BackColor = .BackColor
                    tp.ForeColor = .ForeColor
                    tp.FlatAppearance.CheckedBackColor = Color.FromArgb(43, 139, 43)
                    tp.FlatAppearance.BorderSize = 0
                    ChkDoc.BackColor = .BackColor
                    ChkDoc.ForeColor = .ForeColor
                    ChkDoc.UseVisualStyleBackColor = True
                End With
                tp.FlatStyle = FlatStyle.Flat
                tp.Appearance = Appearance.Button
                tp.Image = MediosPago.Icono(CInt(Val(tp.Tag)), tp.Text, 28)
                tp.ImageAlign = ContentAlignment.MiddleLeft
                tp.TextAlign = ContentAlignment.MiddleLeft
                tp.TextImageRelation = TextImageRelation.ImageBeforeText
                tp.Padding = New System.Windows.Forms.Padding(6, 0, 0, 0)
                AddHandler tp.CheckedChanged, AddressOf tp_click
                pan_pag.Controls.Add(tp)
                If i = 0 Then primero = tp
                If Val(tp.Tag) = 1 Then efectivo = tp
            Next
        End If
        ds.Dispose()
        elegido = If(efectivo, primero)
        If elegido IsNot Nothing AndAlso autoSeleccionar Then
            _cargandoMetodos = True
            elegido.Checked = True
            _cargandoMetodos = False
        End If
    End Sub

    Private Sub tp_click(sender As Object, e As EventArgs)
        Dim rb As RadioButton = TryCast(sender, RadioButton)
        If rb IsNot Nothing AndAlso Not rb.Checked Then Exit Sub
        MetodoPago = sender.Tag
        If Val(sender.Tag) = CuponService.MEDIO_CUPON Then
            If Not _cargandoMetodos Then RedimirCuponEnCaja()
        Else
            TxtPago.Enabled = True
            TxtPago.Text = LblSaldo.Text
            If Val(sender.Tag) > 1 Then
                TxtCardnumber.Enabled = True
                TxtCardnumber.BackColor = Color.Yellow
                TxtCardnumber.Focus()
            Else
                TxtCardnumber.Enabled = False
                TxtPago.Focus()
                TxtPago.SelectAll()
            End If
            If Not _cargandoMetodos Then MostrarDetalleCobranza(True)
        End If
    End Sub

    ' Muestra u oculta el detalle del cobro (importes, referencia, lista de pagos y Guardar)
    Private Sub MostrarDetalleCobranza(mostrar As Boolean)
        Dim ctrls As Control() = {Label13, TxtPago, Label5, LblSaldo, Label10, LblTotal, Label11, LblVuelto, Label14, TxtCardnumber, CmdGuardar, LstPagos, LblPagosTit}
        For Each c As Control In ctrls
            If c IsNot Nothing Then c.Visible = mostrar
        Next
    End Sub


    Private Sub _latidoLock_Tick(sender As Object, e As EventArgs) Handles _latidoLock.Tick
        Try
            BloqueoPedido.Refrescar()
        Catch
        End Try
    End Sub

    Private Sub CobrarCaja_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            _latidoLock.Stop()
        Catch
        End Try
        Me.Dispose()
    End Sub
    Private Sub CobrarCaja_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Conexion.Cargar_Combo(DtTipo, "select id, descripcion from tbl_tipcomp where facturacion=1 and id in('01','03')")
        DtTipo.SelectedValue = Conexion.TipDoc
        ' El tipo lo manda el pedido recién emitido (Conexion.TipDoc); no se cambia desde aquí
        DtTipo.Enabled = False
        LblSerie.Text = Conexion.Lblterminal
        LblCorrela.Text = Conexion.BuscarDato("select Correlativo+1 from tbl_terminales where id=" & LblSerie.Text & " and tipdoc='" & DtTipo.SelectedValue & "' ", 0)
        ' Prepara la tabla de pagos captados por mesa y el procedimiento de consolidación en caja
        EnsurePagospTable()
        EnsureCajaConsolidadoSP()
        Try
            ' Homologa el tipo de documento de los pagos ya capturados al que sí se emitirá (TK <> Boleta/Factura)
            BDTools.UpdateRegistrosS("update ignore tbl_pagosp set TipDoc='" & Conexion.TipDoc & "' where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & Conexion.LblCorrelativo & " and TipDoc<>'" & Conexion.TipDoc & "'")
        Catch
        End Try

        BuildPagosList()
        ItemPago()
        MetodosLoad()
        CargarPagos()
        ' Si el pedido ya tiene todo el importe cubierto (p. ej. cobrado parcialmente con cupón),
        ' basta habilitar el botón de guardar para que se pueda cerrar el proceso.
        If PedidoYaCubierto() Then
            CmdGuardar.Enabled = True
        End If
        ' El detalle del cobro queda oculto hasta que se elija un medio de pago
        MostrarDetalleCobranza(False)
        ' Mientras esta ventana esté abierta, mantiene la mesa bloqueada para esta terminal
        _latidoLock.Start()
        ' Si se abre siguiendo el medio de pago elegido en la mesa, selecciónalo de una vez
        If _preMetodo > 0 Then
            If PreseleccionarMetodo(_preMetodo) Then
                ' Cobro único bajo un medio elegido en la mesa: ventana compacta
                CompactarParaMedioUnico(_preMetodoNombre)
            Else
                ' El medio ya no está disponible (desactivado u otro motivo): se avisa y se sale
                MessageBox.Show(Me, "El medio de pago elegido no está disponible en este momento." & vbCrLf & _
                                "Vuelva a elegir el medio de pago.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                AddHandler Me.Shown, Sub(sd, ev) Me.Close()
            End If
        End If
    End Sub

    ' Construye en tiempo de ejecución la lista que recoge los pagos captados para esta mesa
    Private Sub BuildPagosList()
        If LstPagos IsNot Nothing Then Exit Sub

        LblPagosTit = New Label()
        LblPagosTit.Text = "Pagos registrados"
        LblPagosTit.Font = New Font("Segoe UI Semibold", 9.0!, FontStyle.Bold)
        LblPagosTit.Location = New Point(6, 402)
        LblPagosTit.Size = New Size(300, 18)

        LstPagos = New ListView()
        LstPagos.View = View.Details
        LstPagos.FullRowSelect = True
        LstPagos.HeaderStyle = ColumnHeaderStyle.Nonclickable
        LstPagos.MultiSelect = False
        LstPagos.Location = New Point(6, 422)
        LstPagos.Size = New Size(549, 120)
        LstPagos.Columns.Add("Medio de pago", 250, HorizontalAlignment.Left)
        LstPagos.Columns.Add("Referencia", 170, HorizontalAlignment.Left)
        LstPagos.Columns.Add("Monto", 115, HorizontalAlignment.Right)

        Me.Controls.Add(LblPagosTit)
        Me.Controls.Add(LstPagos)
        Me.ClientSize = New Size(565, 620)
        CmdGuardar.Location = New Point(226, 555)
        CmdSalir.Location = New Point(391, 555)
    End Sub

    ' Lee los pagos ya captados para esta mesa desde tbl_pagosp y los lista en orden de captura
    Private Sub CargarPagos()
        If LstPagos Is Nothing Then Exit Sub

        LstPagos.Items.Clear()
        Dim ds As New DataSet
        ds = BDTools.CargaDS("select p.id_tpago, ifnull(m.descripcion, concat('Metodo ', p.id_tpago)) medio, p.Referencia, p.Pago from tbl_pagosp p left join tbl_metodos m on m.id=p.id_tpago where p.id_terminal=" & Conexion.Lblterminal & " and p.Id_venta=" & Conexion.LblCorrelativo & " and p.tipdoc='" & Conexion.TipDoc & "' order by p.Secuencia")
        Dim abonado As Double = 0
        For Each row As DataRow In ds.Tables(0).Rows
            Dim it As New ListViewItem(row("medio").ToString)
            it.SubItems.Add(row("Referencia").ToString)
            it.SubItems.Add(Format(CDbl(row("Pago")), "##,##0.00"))
            LstPagos.Items.Add(it)
            abonado += CDbl(row("Pago"))
        Next
        ds.Dispose()
        If LblPagosTit IsNot Nothing Then LblPagosTit.Text = "Pagos registrados   —   Abonado: S/ " & Format(abonado, "##,##0.00")
    End Sub

    ' Total real del pedido: monto menos anticipos
    Private Function TotalPedido() As Double
        Return Math.Round(CDbl(DocumentoEmis.LblMonto.Text) - CDbl(DocumentoEmis.LblAnticipos.Text), 2)
    End Function

    ' Total realmente cobrado del pedido (suma de pagos ya capturados en tbl_pagosp)
    Private Function AbonadoPedido() As Double
        Return CDbl(Conexion.BuscarDato("select ifnull(sum(Pago),0) from tbl_pagosp where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & Conexion.LblCorrelativo & " and tipdoc='" & Conexion.TipDoc & "'", 0))
    End Function

    ' True si ya hay algún pago capturado con un medio distinto de efectivo (condición para
    ' permitir la forma de cobro mixta: "todavía faltan X S/ — ¿se cobra en efectivo?")
    Private Function HayPagoNoEfectivoRegistrado() As Boolean
        Try
            ' Cuenta todo lo registrado en tbl_pagosp, incluso un tecleo a medias (p.ej.
            ' tarjeta con importe capturado pero aún sin operación): eso también es un pago
            ' registrado y la alerta de cobro mixto debe poder salir antes de guardarlo.
            Dim s As String = Conexion.BuscarDato("select count(*) from tbl_pagosp where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & Conexion.LblCorrelativo & " and tipdoc='" & Conexion.TipDoc & "' and id_tpago>1", 0) & ""
            ' Sin dato (tabla recién creada u otro error) no se bloquea la cobranza normal
            If s.Trim.Length = 0 OrElse Not IsNumeric(s) Then Return True
            Return Val(s) > 0
        Catch
            Return True
        End Try
    End Function

    ' Pregunta única y natural cuando ya hay pagos no-efectivo registrados y se intenta
    ' completar el resto en efectivo. tecleadoEfectivo > 0 cambia el encuadre (se tecleó
    ' algo en efectivo que no alcanza). Devuelve True si se cobra el resto en efectivo.
    Private Function ConfirmarRestoEnEfectivo(ByVal monto As Double, Optional tecleadoEfectivo As Double = 0) As Boolean
        Dim tx As String
        If tecleadoEfectivo > 0 Then
            tx = "Tecleó S/ " & Format(tecleadoEfectivo, "##,##0.00") & " en efectivo, pero al pedido le faltan S/ " & Format(monto, "##,##0.00") & "." & vbCrLf & vbCrLf & "¿Se cobran los S/ " & Format(monto, "##,##0.00") & " completos en EFECTIVO?"
        Else
            tx = "Este pedido se está cobrando por partes y todavía faltan S/ " & Format(monto, "##,##0.00") & "." & vbCrLf & vbCrLf & "¿Esa parte se cobra en EFECTIVO?"
        End If
        Return MessageBox.Show(Me, tx & vbCrLf & vbCrLf & _
                               "Si otra persona paga con tarjeta u otro medio, elija NO y registre su pago con su medio y su número de operación.", _
                               "Cobro mixto: resto en efectivo", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function

    ' True cuando el cobro parcial (cupón/vale) ya cubrió todo el pedido
    Private Function PedidoYaCubierto() As Boolean
        Dim tb As Double = 0
        Double.TryParse(LblTotal.Text.Replace(",", ""), tb)
        Return tb <= 0 AndAlso AbonadoPedido() > 0
    End Function
    Private Sub ItemPago()
        ' El monto a pagar es el total real del pedido menos todo lo que ya se abonó
        Conexion.SaldoPago = Math.Round(TotalPedido() - AbonadoPedido(), 2)
        If Conexion.SaldoPago < 0 Then Conexion.SaldoPago = 0
        LblTotal.Text = Format(Conexion.SaldoPago, "##,##0.00")
        LblSaldo.Text = Format(Conexion.SaldoPago, "##,##0.00")
        LblVuelto.Text = "0.00"

    End Sub

    ' True si la referencia (nro. operación) ya aparece en cobros del mes actual: pagos ya
    ' acreditados o pagos captados de pedidos en tbl_pagosp.
    Private Function ReferenciaDuplicada(ByVal referencia As String) As Boolean
        Dim r As String = referencia.Trim.ToUpper.Replace("'", "")
        If r.Length = 0 Then Return False
        Try
            ' En la vista de reversiones (pagos ya acreditados, ventas vigentes)
            Dim hit1 = Conexion.BuscarDato("select count(*) from vw_pagosr where upper(trim(referencia))='" & r & "' and year(fecha)=year(current_date()) and month(fecha)=month(current_date())", 0)
            If Val("" & hit1) > 0 Then Return True
            ' Y también entre los pagos ya captados en tbl_pagosp (cobros de pedidos del mes,
            ' p. ej. una tarjeta con la misma operación del último cobro)
            Dim hit2 = Conexion.BuscarDato("select count(*) from tbl_pagosp p join tbl_pedidoh h on h.id_terminal=p.id_terminal and h.id_venta=p.Id_venta where p.id_tpago>1 and upper(trim(p.Referencia))='" & r & "' and year(h.FechaHora)=year(current_date()) and month(h.FechaHora)=month(current_date())", 0)
            Return Val("" & hit2) > 0
        Catch ex As Exception
            Try
                BDTools.UpdateRegistrosS("insert into tbl_eventos (Evento) values('Pagos: ReferenciaDuplicada fallo: " & ex.Message.Replace("'", " ") & "')")
            Catch
            End Try
            Return False
        End Try
    End Function
    Private Function RegistrarPagoParcial(ByVal montoAbonado As Double, ByVal montoExtra As Double, ByVal idBanco As String) As Boolean
        Dim sec As Integer = Val(Conexion.BuscarDato("select max(Secuencia) from tbl_pagosp where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & Conexion.LblCorrelativo & " and tipdoc='" & Conexion.TipDoc & "'", 0)) + 1
        montoAbonado = Math.Round(montoAbonado, 2)
        Dim tb As Double = 0, rc As Double = 0, vt As Double = 0
        Double.TryParse(LblTotal.Text, tb)
        Double.TryParse(TxtPago.Text, rc)
        Double.TryParse(LblVuelto.Text, vt)
        BDTools.UpdateRegistrosS("insert ignore into tbl_pagosp values(" & Conexion.Lblterminal & "," & Conexion.LblCorrelativo & "," & sec & "," & tb & "," & MetodoPago & "," & montoAbonado & "," & rc & "," & vt & ",'" & TxtCardnumber.Text.ToUpper.Replace("'", "") & "',1," & montoExtra & "," & Conexion.Tc & ",'" & Conexion.TipDoc & "','" & idBanco.Replace("'", "") & "','')")
        ' VERIFICA que el pago quedó registrado (el INSERT puede fallar en silencio por
        ' restricción de tabla, abortado de sesión o error de red, ignorando "insert ignore"):
        ' si no se registra, NO se permite cerrar el pedido ni se pasa nada a efectivo
        Dim confirm As String = Conexion.BuscarDato("select count(*) from tbl_pagosp where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & Conexion.LblCorrelativo & " and tipdoc='" & Conexion.TipDoc & "' and Secuencia=" & sec & " and id_tpago=" & MetodoPago & " and abs(Pago-" & montoAbonado & ")<0.005", 0) & ""
        If Val(confirm) < 1 Then
            MessageBox.Show(Me, "No se pudo registrar el pago de S/ " & Format(montoAbonado, "##,##0.00") & "." & vbCrLf & _
                            "No se cerró el pedido ni se pasó nada a efectivo. Revise la lista de pagos y vuelva a intentarlo.", _
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function

    ' Cobro con cupón/vale: abre la pantalla de redención, aplica lo redimido como pago
    ' parcial del saldo e imprime la constancia de uso del cupón.
    Private Sub RedimirCuponEnCaja()
        ItemPago()
        Dim saldo As Decimal = CDec(Conexion.SaldoPago)
        If saldo <= 0D Then
            MessageBox.Show("El pedido ya está cubierto; no queda saldo para aplicar un cupón.", "Cupón", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim idAper As Integer = 0
        Dim objAp As Object = Conexion.BuscarDato("select id from tbl_cajah where estado=0 and serie=" & Conexion.Lblterminal & " order by id desc limit 1", 0)
        If objAp IsNot Nothing AndAlso IsNumeric(objAp) Then idAper = CInt(objAp)

        Using fRedim As New frmRedimirCupon(Conexion.TipDoc, Conexion.Lblterminal, Conexion.LblCorrelativo, idAper, saldo)
            fRedim.ShowDialog(Me)
            If fRedim.DialogResult <> DialogResult.OK OrElse fRedim.Redimido Is Nothing OrElse Not fRedim.Redimido.Ok Then Return

            Dim red As CuponService.ResultadoRedencion = fRedim.Redimido
            Dim iu As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim sec As Integer = Val(Conexion.BuscarDato("select max(Secuencia) from tbl_pagosp where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & Conexion.LblCorrelativo & " and tipdoc='" & Conexion.TipDoc & "'", 0)) + 1
            BDTools.UpdateRegistrosS("insert ignore into tbl_pagosp values(" & Conexion.Lblterminal & "," & Conexion.LblCorrelativo & "," & sec & "," & CDbl(LblTotal.Text) & "," & CuponService.MEDIO_CUPON & "," & red.Aplicado.ToString(iu) & "," & red.Aplicado.ToString(iu) & ",0,'" & red.IdCupon.Replace("'", "") & "',1,0," & Conexion.Tc & ",'" & Conexion.TipDoc & "','CUPON','')")

            ' Imprime la constancia de uso del cupón y actualiza el saldo visible
            ImprimirUsoCupon(red)
            CargarPagos()
            ItemPago()
            CmdGuardar.Enabled = PedidoYaCubierto()
            MostrarDetalleCobranza(True)
        End Using
    End Sub

    ' Imprime la constancia de consumo de un cupón (uso como medio de pago) en la
    ' impresora configurada para esta terminal/documento
    Private Sub ImprimirUsoCupon(red As CuponService.ResultadoRedencion)
        Try
            Dim impr As String = Convert.ToString(Conexion.BuscarDato("select IMPRESORA from tbl_imprinters where td='" & Conexion.TipDoc & "' and serie=" & Conexion.Lblterminal & " and terminal='" & My.Computer.Name.Replace("'", "''") & "' limit 1", 0))
            If String.IsNullOrWhiteSpace(impr) Then impr = New PrinterSettings().PrinterName
            Dim eprn As New EscPosCuponUso(impr)
            eprn.Imprimir(red.IdCupon, red.Origen, red.Aplicado, Conexion.TipDoc, Conexion.Lblterminal, Conexion.LblCorrelativo, BDTools._usuarioLogueado, "")
        Catch ex As Exception
            EventLogHelper.LogError("CobrarCaja.ImprimirUsoCupon", ex, red.IdCupon)
        End Try
    End Sub

    Private Sub TxtPago_GotFocus(sender As Object, e As EventArgs) Handles TxtPago.GotFocus
        LastControl = TxtPago
        TxtPago.SelectAll()
    End Sub
    Private Sub TxtPago_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtPago.KeyPress
        SoloNumeros(TxtPago, sender, e)
    End Sub
    Private Sub TxtPago_TextChanged(sender As Object, e As EventArgs) Handles TxtPago.TextChanged
        If LblTotal.Text.Trim.Length = 0 Then Exit Sub
        If TxtPago.Text.Trim.Length = 0 Then
            CmdGuardar.Enabled = PedidoYaCubierto()
            LblSaldo.Text = LblTotal.Text
            LblVuelto.Text = "0.00"
        Else
            Dim pg As Double = 0, tb As Double = 0
            If Not Double.TryParse(TxtPago.Text, pg) OrElse Not Double.TryParse(LblTotal.Text, tb) Then
                CmdGuardar.Enabled = False
                Exit Sub
            End If
            If pg <= 0 Then
                ' Tecleó cero o negativo: no hay abono, saldo completo e impedir el guardado
                LblSaldo.Text = LblTotal.Text
                LblVuelto.Text = "0.00"
                CmdGuardar.Enabled = PedidoYaCubierto()
            ElseIf pg > tb Then
                ' Recibió más de lo que vale el pedido: se cobra todo y se le devuelve el cambio
                LblVuelto.Text = Format(pg - tb, "####,##00.00")
                LblSaldo.Text = "0.00"
                CmdGuardar.Enabled = True
            ElseIf pg < tb Then
                ' Abono parcial: queda un saldo y se permite registrarlo para seguir con otro pago
                LblVuelto.Text = "0.00"
                LblSaldo.Text = Format(tb - pg, "####,##00.00")
                CmdGuardar.Enabled = True
            Else
                ' Importe exacto, nada menos y nada más
                LblVuelto.Text = "0.00"
                LblSaldo.Text = "0.00"
                CmdGuardar.Enabled = True
            End If
        End If
    End Sub


    Private Sub ChkDoc_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDoc.CheckedChanged
        If ChkDoc.Checked = True Then
            TxtDocumento.Enabled = ChkDoc.Checked
            TxtDocumento.SelectAll()
        Else
            TxtDocumento.Enabled = ChkDoc.Checked
            TxtDocumento.Text = 0
            LblCorrela.Text = Conexion.BuscarDato("select Correlativo+1 from tbl_terminales where id=" & LblSerie.Text & " and tipdoc='" & DtTipo.SelectedValue & "' ", 0)
        End If

    End Sub


    Private Sub FSW_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        CadenaFirma = e.Name
    End Sub
    Public Function MyCurrentInputLanguage() As String
        Dim currentInputLanguage As InputLanguage = InputLanguage.CurrentInputLanguage
        Return currentInputLanguage.Culture.Name
    End Function
    Public Function CleanInput(ByVal strIn As String) As String

        ' Replace invalid characters with spaces.
        Try
            Return Regex.Replace(strIn, "[^\w\.@-]", " ")

            ' If we timeout when replacing invalid characters,  
            ' we should return Empty.
        Catch ex As TimeoutException
            Return String.Empty

        End Try

    End Function
    Private Sub TxtPago_Click(sender As Object, e As EventArgs) Handles TxtPago.Click
        TxtPago.SelectAll()

    End Sub
    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        Try
            ' El cobro debe ir siempre ligado a una caja abierta para que entre al arqueo
            ' Si no hay caja abierta se cancela el cobro
            Dim objAperApp = Conexion.BuscarDato("select id from tbl_cajah where estado=0 AND serie=" & Conexion.Lblterminal & " ORDER BY id DESC LIMIT 1", 0)
            If objAperApp Is Nothing OrElse String.IsNullOrWhiteSpace(objAperApp.ToString) Then
                MessageBox.Show(Me, "No hay caja aperturada para esta terminal. La cobranza requiere una caja abierta.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim idAperApp As Integer = 0
            If Integer.TryParse(objAperApp.ToString, idAperApp) AndAlso idAperApp > 0 Then
                Conexion.IdCajaActiva = idAperApp
            End If
            Dim tb As Double = 0
            If Not Double.TryParse(LblTotal.Text, tb) Then
                MessageBox.Show(Me, "No se pudo leer el total del pedido.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Pedido ya cubierto con cupón/vale: sólo se cierra el proceso y se emite el
            ' comprobante, sin pasar saldo alguno a efectivo.
            If PedidoYaCubierto() Then
                ' Cobro SIN comprobante (forma rápida): el pedido queda concluido sin documento
                ' y por tanto el cliente no es obligatorio
                If Not SoloCobrar AndAlso DocumentoEmis.TxtRuc.Text.Trim.Length = 0 Then
                    MessageBox.Show(Me, "Falta indicar el cliente (DNI o RUC) para emitir el comprobante.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                Me.Enabled = False
                CmdGuardar.Enabled = False
                Conexion.SaldoPago = 0
                FinalizarPedidoCubierto()
                Exit Sub
            End If

            ' Se exige haber elegido el medio de pago (ya no se guarda por omisión a efectivo)
            If MetodoPago <= 0 Then
                MessageBox.Show(Me, "Elija el medio de pago de este cobro.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim rc As Double = 0, vt As Double = 0
            Double.TryParse(TxtPago.Text, rc)
            If rc <= 0 And MetodoPago = 1 Then
                MessageBox.Show(Me, "El monto en efectivo no puede ser cero", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If rc > tb And MetodoPago > 1 Then
                MessageBox.Show(Me, "El monto con tarjeta no puede ser mayor al monto del pedido", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If MetodoPago > 1 And MetodoPago < 30 Then
                If TxtCardnumber.Text.Trim.Length = 0 Then
                    TxtCardnumber.Enabled = True
                    TxtCardnumber.BackColor = Color.Yellow
                    TxtCardnumber.Focus()
                    Exit Sub
                End If
                ' La referencia (Nro. operación) no puede repetirse en cobros acreditados del mes
                If ReferenciaDuplicada(TxtCardnumber.Text) Then
                    MessageBox.Show(Me, "Ya existe un cobro con esa referencia (operación) este mes." & vbCrLf & _
                                    "Si necesita usar el mismo número, agréguelo así: LOTE-REF.", _
                                    "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    TxtCardnumber.Enabled = True
                    TxtCardnumber.BackColor = Color.Yellow
                    TxtCardnumber.Focus()
                    Exit Sub
                End If
            End If

            ' Cliente obligatorio cuando se termina de cubrir el pedido y se emitirá comprobante
            If Not SoloCobrar AndAlso DocumentoEmis.TxtRuc.Text.Trim.Length = 0 Then
                If rc >= tb - 0.005 Then
                    MessageBox.Show(Me, "Falta indicar el cliente (DNI o RUC) para emitir el comprobante.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            ' Cobro mixto en efectivo: si ya hay pagos no-efectivo registrados y se está por
            ' completar lo que falta en efectivo, pedir confirmación
            If MetodoPago = 1 AndAlso Not _efectivoConfirmado AndAlso rc >= tb - 0.005 AndAlso HayPagoNoEfectivoRegistrado() Then
                If Not ConfirmarRestoEnEfectivo(tb) Then Exit Sub
            End If

            ' Bloqueo inmediato: evita doble clic en guardar (pago y pedido duplicados)
            Me.Enabled = False
            CmdGuardar.Enabled = False

            ' No se puede abonar más de lo que vale el pedido: el excedente es vuelto,
            ' no un pago independiente
            Dim montoAbonado As Double = Math.Round(Math.Min(rc, CDbl(LblTotal.Text)), 2)
            If montoAbonado <= 0 Then
                Me.Enabled = True
                Exit Sub
            End If

            ' Registra el abono en el pago parcial de la mesa
            If Not RegistrarPagoParcial(montoAbonado, 0, "") Then
                Me.Enabled = True
                CmdGuardar.Enabled = True
                Exit Sub
            End If

            TxtPago.Text = 0
            TxtCardnumber.Text = ""
            MetodoPago = 0
            TxtCardnumber.Enabled = False
            TxtCardnumber.BackColor = Color.White

            ' Recalcula el saldo real, refresca lo capturado, cierra si ya está cubierto
            ItemPago()
            MetodosLoad(Conexion.SaldoPago <= 0) ' Sólo autoselecciona un medio si ya se cubrió todo
            CargarPagos()
            If Conexion.SaldoPago > 0 AndAlso SoloCobrar Then
                ' Forma rápida (ANOTAR): no se emitió comprobante y el pedido NO quedó cubierto,
                ' así que no se cierra ni se sigue: se deja el cobro anotado y la ventana en pie
                ' para el siguiente pago, o hasta que alguien lo cobre con boleta/factura
                ItemPago()
            End If
            If Conexion.SaldoPago > 0.005 AndAlso SoloCobrar Then
                ' ANOTAR con saldo pendiente: el pedido no se cierra y se avisa al cajero
                Me.Enabled = True
                CargarPagos()
                MessageBox.Show(Me, "Todavía faltan S/ " & Format(Conexion.SaldoPago, "##,##0.00") & " por cobrar: el pedido NO se cerró." & vbCrLf & _
                                "Revise los pagos registrados y vuelva a dar Anotar.", "Anotar el cobro", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If Conexion.SaldoPago > 0 AndAlso Not SoloCobrar Then
                ' Sólo cobró una parte y quedó saldo: el formulario sigue abierto para otro pago.
                Me.Enabled = True
                If _preMetodo > 0 Then
                    ' Seguimiento del medio elegido en la mesa: se mantiene fijo y listo para el
                    ' siguiente cobro, sin mostrar otros medios ("todavía faltan X S/ en Y")
                    PreseleccionarMetodo(_preMetodo)
                Else
                    TxtPago.Focus()
                End If
                Exit Sub
            End If

            FinalizarPedidoCubierto()
        Catch ex As Exception
            MessageBox.Show(Me, "Error al procesar el pago: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            BDTools.UpdateRegistrosS("insert into tbl_eventos (Evento) values('Pagos: " & ex.Message.Replace("'", " ") & "')")
        Finally
            Me.Enabled = True
        End Try
    End Sub

    ' Cierre del pedido una vez cubierto el importe (total de pagos, o cupón/vale)
    Private Sub FinalizarPedidoCubierto()
        Dim rucCliente As String = DocumentoEmis.TxtRuc.Text.Replace("\", "\\").Replace("'", "''")
        Dim clts As Integer = Conexion.BuscarDato("select count(id_cliente) from tbl_ventah where id_cliente='" & rucCliente & "'", 0)
        Dim tmpr As Integer = Conexion.BuscarDato(String.Format("select tempo from tbl_empresa where id='{0}'", RucdeEmpresa), 0)
        Dim clto As Integer = Conexion.BuscarDato("select liquidar from tbl_clientes where ruc='" & rucCliente & "'", 0)

        ' Cobro SIN comprobante ("anotar el cobro"): se concluye el pedido sin documento
        ' (Estado 6 + caja consolidada) y se libera la mesa
        If SoloCobrar OrElse tmpr = 1 AndAlso clts > 0 And TipDoc = "03" Or clto = 1 Then
            Dim cort As String = If(Val(TxtDocumento.Text) > 0, TxtDocumento.Text.PadLeft(6, "0"), LblCorrelativo.ToString.PadLeft(6, "0"))
            BDTools.UpdateRegistrosS("update tbl_pedidod set estado=6 where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and estado NOT IN (5,6,96,99)")
            BDTools.UpdateRegistrosS("update tbl_pedidoh set estado=6, comentarios='" & TipDoc & ":" & Lblterminal.ToString.PadLeft(3, "0") & "-" & cort & "' where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and estado NOT IN (5,6,96,99)")
            ' Registra el cobro (todos los pagos que ya entraron por esta mesa) en la caja
            RegistrarCajaConsolidado()
            ' Descarga del inventario lo vendido (el pedido se concluye sin comprobante)
            DescargarInventarioDelPedido()
            If BDTools.ModoTrabajo = 1 Then
                BDTools.LiberarMesaDePedido(Lblterminal, LblCorrelativo, 0)
            End If
            DocumentoEmis.TicketClear("03")
            DocumentoEmis.CargaPedidosPendientes()
            Me.Enabled = True ' a disabled form is not closed under Mono
            Me.Close()
        Else
            ' boleta o factura con RUC

            Dim ds As New DataSet
            ds = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='" & TipDoc & "' and serie=" & Lblterminal & " and terminal='" & My.Computer.Name & "'")
            ' Impresora de comprobantes no configurada: se pide elegirla (al momento de emitir)
            If ds.Tables(0).Rows.Count <> 1 Then
                If Not ImpresoraHelper.AsegurarImpresoraDocumento(TipDoc, CInt(Val(Lblterminal.ToString)), My.Computer.Name, "Seleccionar impresora para emitir el comprobante") Then
                    ds.Dispose()
                    CmdGuardar.Enabled = True
                    Exit Sub
                End If
                ds = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='" & TipDoc & "' and serie=" & Lblterminal & " and terminal='" & My.Computer.Name & "'")
            End If
            Dim prt As String = ""
            Dim tpi As Integer = 0
            Dim tpp As Integer = 0
            If ds.Tables(0).Rows.Count = 1 Then
                prt = ds.Tables(0).Rows.Item(0).ItemArray(0).ToString
                tpi = ds.Tables(0).Rows.Item(0).ItemArray(1)
                tpp = ds.Tables(0).Rows.Item(0).ItemArray(2)
                ds.Dispose()

                If CInt(TxtDocumento.Text) = 0 Then ' Si no hay un preimpreso, entonces lee el correlativo de la bd

                    TxtDocumento.Text = Conexion.ComprobantePedido(DtTipo.SelectedValue, Lblterminal, LblCorrelativo, TxtDocumento.Text)

                    If ChkDoc.Checked = True Then
                        Dim doc As Integer = CInt(TxtDocumento.Text)
                        ChkDoc.Checked = False
                        TxtDocumento.Text = doc
                    End If
                End If
                ' Los pagos ya se captaron a nivel de MESA en tbl_pagosp: aquí se trasladan al
                ' comprobante (consolidando el efectivo en un único registro) antes de sacar las vistas
                If Not TransferPagospAPagos() Then
                    MessageBox.Show(Me, "No se pudieron registrar todos los pagos en el comprobante." & vbCrLf & _
                                    "Los pagos siguen guardados: vuelva a dar Guardar. Si se repite, avise a sistemas.", _
                                    "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    CmdGuardar.Enabled = True
                    Exit Sub
                End If
                ImprimirDocs(prt, tpi, tpp)

            Else
                ds.Dispose()
                CmdGuardar.Enabled = True
            End If
        End If
    End Sub

    Private Function TransferPagospAPagos() As Boolean
        Dim clts As Integer = Val(Conexion.BuscarDato("select count(id_cliente) from tbl_ventah where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & TxtDocumento.Text & " and tipdoc='" & Conexion.TipDoc & "'", 0))
        If clts <> 1 Then Return False

        Dim ds As New DataSet
        ds = BDTools.CargaDS("select Secuencia,Monto,id_tpago,Pago,Dinero,Cambio,Referencia,id_moneda,ME,TC from tbl_pagosp where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & Conexion.LblCorrelativo & " and tipdoc='" & Conexion.TipDoc & "' order by Secuencia")

        ' El efectivo (id_tpago=1) aunque esté fraccionado en varios billetes se consolida en UN
        ' solo registro en tbl_pagos: se guarda lo realmente abonado y el dinero recibido menos
        ' el vuelto, para que el arqueo de caja cuadre sin vistas de reemplazo
        Dim primerEfectivo As Integer = -1
        Dim efecPago As Double = 0, efecDinero As Double = 0, efecCambio As Double = 0
        For Each rowP As DataRow In ds.Tables(0).Rows
            If CInt(rowP("id_tpago")) = 1 Then
                If primerEfectivo < 0 Then primerEfectivo = CInt(rowP("Secuencia"))
                efecPago += CDbl(rowP("Pago"))
                efecDinero += CDbl(rowP("Dinero"))
                efecCambio += CDbl(rowP("Cambio"))
            End If
        Next

        Dim secs As New List(Of String)
        For Each rowP As DataRow In ds.Tables(0).Rows
            Dim esEfec As Boolean = CInt(rowP("id_tpago")) = 1
            If esEfec AndAlso CInt(rowP("Secuencia")) <> primerEfectivo Then Continue For

            Dim montoP As Double = Math.Round(If(esEfec, efecPago, CDbl(rowP("Pago"))), 2)
            Dim dineroP As Double = If(esEfec, efecDinero, CDbl(rowP("Dinero")))
            Dim cambioP As Double = If(esEfec, efecCambio, CDbl(rowP("Cambio")))
            BDTools.UpdateRegistrosS("insert ignore into tbl_pagos values(" & Conexion.Lblterminal & "," & TxtDocumento.Text & "," & CInt(rowP("Secuencia")) & "," & CDbl(rowP("Monto")) & "," & CInt(rowP("id_tpago")) & "," & montoP & "," & dineroP & "," & cambioP & ",'" & rowP("Referencia").ToString.Replace("'", "") & "'," & CInt(rowP("id_moneda")) & "," & CDbl(rowP("ME")) & "," & CDbl(rowP("TC")) & ",'" & TipDoc & "')")
            secs.Add(CInt(rowP("Secuencia")).ToString)
        Next
        ds.Dispose()

        ' Verificación crítica: el pago DEBE estar en tbl_pagos antes de purgar tbl_pagosp
        ' (si el INSERT falló en silencio, purgar tbl_pagosp haría perder el dinero cobrado)
        If secs.Count > 0 Then
            Dim conf As String = Conexion.BuscarDato("select count(*) from tbl_pagos where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & TxtDocumento.Text & " and TipDoc='" & Conexion.TipDoc & "' and Secuencia in (" & String.Join(",", secs) & ")", 0) & ""
            If Val(conf) <> secs.Count Then Return False
        End If

        ' El detalle de cobros ya quedó trasladado: se limpia la tabla de cobranza de la mesa
        BDTools.UpdateRegistrosS("delete from tbl_pagosp where id_terminal=" & Conexion.Lblterminal & " and Id_venta=" & Conexion.LblCorrelativo & " and tipdoc='" & Conexion.TipDoc & "'")
        Return True
    End Function

    ' Registra el cobro del pedido en la caja activa con TODOS sus pagos de una vez (al
    ' concluir el cobro) y de forma consolidada en tbl_cajad (sin duplicados, un registro por medio).
    ' La lógica vive en el procedimiento almacenado sp_caja_consolidado.
    Private Sub RegistrarCajaConsolidado()
        BDTools.UpdateRegistrosS("call sp_caja_consolidado(" & Conexion.Lblterminal & "," & Conexion.LblCorrelativo & ",'" & Conexion.TipDoc & "')")
    End Sub

    ' "Anotar el cobro" (forma rápida): el pago (total o parcial) se registra SIN emitir
    ' comprobante y entra al arqueo de caja con el pedido como referencia; cubierto el total,
    ' el pedido se concluye sin boleta ni factura. Quienes piden documento van por la forma
    ' tradicional (Guardar y emitir desde esta misma ventana).
    Private Sub SoloCobrar_Click(sender As Object, e As EventArgs)
        ' Debe haber caja aperturada para que el cobro entre al arqueo
        Dim objAperApp = Conexion.BuscarDato("select id from tbl_cajah where estado=0 AND serie=" & Conexion.Lblterminal & " ORDER BY id DESC LIMIT 1", 0)
        If objAperApp Is Nothing OrElse String.IsNullOrWhiteSpace(objAperApp.ToString) Then
            MessageBox.Show(Me, "No hay caja aperturada para esta terminal. La cobranza requiere una caja abierta.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ItemPago()
        If Not PedidoYaCubierto() AndAlso Conexion.SaldoPago <= 0 Then
            MessageBox.Show(Me, "No hay importe por cobrar en este pedido.", "Anotar el cobro", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Pago parcial sin comprobante: queda un saldo y el pedido SIGUE abierto hasta que
        ' se cubra (sin RUC, no se emite boleta ni factura). La parte anotada entra sin
        ' comprobante; el resto, si se anota también, concluye el pedido y se libera la mesa.
        Dim pagoCapturable As Double = 0
        Double.TryParse(TxtPago.Text, pagoCapturable)
        Dim aviso As String
        If Not PedidoYaCubierto() AndAlso pagoCapturable > 0 AndAlso pagoCapturable < Conexion.SaldoPago - 0.005 Then
            aviso = "Se va a anotar un pago de S/ " & Format(pagoCapturable, "##,##0.00") & " SIN emitir comprobante." & vbCrLf & vbCrLf & _
                   "• Faltarán S/ " & Format(Conexion.SaldoPago - pagoCapturable, "##,##0.00") & " por cobrar: el pedido sigue abierto hasta cubrirlos." & vbCrLf & _
                   "• Si después se cobra el resto con Anotar, el pedido se concluye sin boleta ni factura." & vbCrLf & vbCrLf & "¿Continuar?"
        Else
            aviso = "Se va a cobrar SIN emitir comprobante." & vbCrLf & vbCrLf & _
                   "• El cobro entra al arqueo de caja, con el pedido como referencia." & vbCrLf & _
                   "• La mercadería se descarga del almacén." & vbCrLf & _
                   "• El pedido queda concluido: después no se le puede emitir boleta ni factura." & vbCrLf & vbCrLf & _
                   "¿Continuar?"
        End If
        If MessageBox.Show(Me, aviso, "Anotar el cobro", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub

        ' Si el cajero tecleó y aún no dio el botón del medio, se toma ese medio como el elegido
        If Not PedidoYaCubierto() Then
            Dim med As Integer = If(MetodoPago > 1, MetodoPago, _preMetodo)

            ' Teclear sin elegir medio (queda solo el tecleo de efectivo): se entiende que ese
            ' tecleo y el saldo restante se cobran en EFECTIVO. El efectivo es el medio normal
            ' de cobro y es el único que el sistema puede imputar por sí solo (no identifica ni
            ' revalida una transferencia o un yape). Bloquearlo obligaba al cajero a salir y
            ' volver a entrar por tener solo un pago o estar pagando por partes.
            Dim pagoEfec As Double = 0
            Double.TryParse(TxtPago.Text, pagoEfec)
            Dim saldoAntes As Double = Conexion.SaldoPago
            ' Tecleo parcial: se tecleó menos de lo que falta, así que queda saldo por cobrar
            Dim parcial As Boolean = pagoEfec > 0 AndAlso pagoEfec < saldoAntes - 0.005

            If med > 1 Then
                ' Pago con tarjeta/POS SIN comprobante: se exige su operación y se registra por
                ' el monto exacto tecleado (o por el saldo si no se tecleó nada)
                If pagoEfec > saldoAntes + 0.005 Then
                    MessageBox.Show(Me, "El monto con tarjeta no puede ser mayor al monto del pedido.", "Anotar el cobro", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If med < 30 Then
                    If TxtCardnumber.Text.Trim.Length = 0 Then
                        MetodoPago = med
                        MessageBox.Show(Me, "El pago con tarjeta/POS necesita el número de operación (referencia) para anotarse." & vbCrLf & "Ingréselo y vuelva a dar Anotar.", "Anotar el cobro", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        TxtCardnumber.Enabled = True
                        TxtCardnumber.BackColor = Color.Yellow
                        TxtCardnumber.Focus()
                        Exit Sub
                    End If
                    If ReferenciaDuplicada(TxtCardnumber.Text) Then
                        MessageBox.Show(Me, "Ya existe un cobro con esa referencia (operación) este mes." & vbCrLf & _
                                        "Si necesita usar el mismo número, agréguelo así: LOTE-REF.", _
                                        "Anotar el cobro", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        TxtCardnumber.Focus()
                        Exit Sub
                    End If
                End If
                MetodoPago = med
                ' Registra la parte tarjeta anotada por su monto exacto
                Dim abonoTarj As Double = Math.Round(If(pagoEfec > 0, Math.Min(pagoEfec, Conexion.SaldoPago), Conexion.SaldoPago), 2)
                If abonoTarj > 0 Then
                    If Not RegistrarPagoParcial(abonoTarj, 0, "") Then Exit Sub
                    TxtPago.Text = "0"
                    TxtCardnumber.Text = ""
                    MetodoPago = 0
                    TxtCardnumber.Enabled = False
                    TxtCardnumber.BackColor = Color.White
                    ItemPago()
                    CargarPagos()
                End If
            ElseIf parcial Then
                ' Tecleo parcial en efectivo: se registra por su monto exacto para no redondear
                ' a más (que pasaría a guardarse como el total del pedido) y queda saldo.
                MetodoPago = 1
                TxtCardnumber.Text = ""
                If Not RegistrarPagoParcial(Math.Round(pagoEfec, 2), 0, "") Then Exit Sub
                TxtPago.Text = "0"
                MetodoPago = 0
                TxtCardnumber.Enabled = False
                TxtCardnumber.BackColor = Color.White
                ItemPago()
                CargarPagos()
            End If
            If Conexion.SaldoPago > 0 Then
                ' Teclear sin medio NO parcial (o sobrante) se entiende como cobro en EFECTIVO —
                ' pero si ya hay algún pago con tarjeta/yape registrado, se exige la misma pregunta
                ' única del guardado (completar el resto en efectivo o no), así en Guardar y en
                ' Anotar el cobro mixto sigue el mismo camino sin descuadres.
                If parcial OrElse med > 1 OrElse HayPagoNoEfectivoRegistrado() Then
                    If Not ConfirmarRestoEnEfectivo(Conexion.SaldoPago) Then
                        ' El cajero eligió otro medio sin teclear: se reabre el selector sin marcar ninguno
                        MetodosLoad(False)
                        If _preMetodo > 0 Then PreseleccionarMetodo(_preMetodo)
                        Exit Sub
                    End If
                    _efectivoConfirmado = True
                End If
                MetodoPago = 1
                TxtPago.Text = Format(Conexion.SaldoPago, "0.00")
                TxtCardnumber.Text = ""
                LblVuelto.Text = "0.00"
            End If
        End If

        ' Registra el cobro anotado y concluye el pedido (el guardado arma el pago por toda
        ' la cuenta, anota y, si no quedó saldo, cierra y libera la mesa sin documento)
        SoloCobrar = True
        Try
            CmdGuardar.Enabled = True
            CmdGuardar.PerformClick()
        Finally
            SoloCobrar = False
            _efectivoConfirmado = False
        End Try

        ' Si la ventana se cerró sola, el pedido se concluyó; si sigue abierta verifica
        If Not Me.IsDisposed Then
            Dim estadoPedido = Conexion.BuscarDato("select Estado from tbl_pedidoh where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Conexion.LblCorrelativo, 0)
            If estadoPedido IsNot Nothing AndAlso IsNumeric(estadoPedido) AndAlso CInt(estadoPedido) <> Enu_EstadoPedido.Cobrado Then
                MessageBox.Show(Me, "NO se registró el cobro: la mesa sigue ABIERTA." & vbCrLf & "Revise que la caja esté abierta e intente nuevamente.", "Anotar el cobro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    ' True cuando el cobrador llegó desde "Anotar el cobro" (cobro sin comprobante)
    Public Property SoloCobrar As Boolean = False

    Private Sub DescargarInventarioDelPedido()
        Try
            Dim idAlmacen As String = Conexion.BuscarDato("SELECT IFNULL(Id_almacen,0) FROM tbl_pedidoh " & _
                String.Format(" WHERE id_terminal={0} AND id_venta={1}", Lblterminal, LblCorrelativo), 0)
            Dim idCondPago As String = Conexion.BuscarDato("SELECT IFNULL(Id_condPago,1) FROM tbl_pedidoh " & _
                String.Format(" WHERE id_terminal={0} AND id_venta={1}", Lblterminal, LblCorrelativo), 0)
            Dim IdMoneda As String = Conexion.BuscarDato("SELECT IFNULL(id_moneda,1) FROM tbl_pedidoh " & _
                String.Format(" WHERE id_terminal={0} AND id_venta={1}", Lblterminal, LblCorrelativo), 0)
            BDTools.UpdateRegistrosS(String.Format("CALL sp_inventario_salida_pedido({0}, {1}, ", Lblterminal, LblCorrelativo) & _
                       String.Format(" {0}, {1}, {2}, ", CInt(Val(idAlmacen)), CInt(Val(idCondPago)), CInt(Val(IdMoneda))) & _
                       String.Format(" 'PEDIDO', {0}, {1}, 'PD')", Lblterminal, LblCorrelativo))
        Catch ex As Exception
            EventLogHelper.LogError("CobrarCaja.DescargarInventarioDelPedido", ex, String.Format("pedido {0}-{1}", Lblterminal, LblCorrelativo))
            MessageBox.Show(Me, "El cobro quedó registrado, pero NO se pudo descargar el inventario del pedido." & vbCrLf & vbCrLf & _
                            "El stock va a quedar por encima de lo real hasta que se corrija." & vbCrLf & vbCrLf & ex.Message, _
                            "Anotar el cobro", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ImprimirDocs(ByVal Impresora As String, ByVal TipoImpresora As String, ByVal TamPaper As Integer)
        If DocImpreso = False Then
            TxtPago.Enabled = False

            BDTools.UpdateRegistrosS("update tbl_pedidod set estado=5 where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and estado NOT IN (5,6,96,99)")
            BDTools.UpdateRegistrosS("update tbl_pedidoh set estado=5,comentarios='" & TipDoc & ":" & Lblterminal.ToString.PadLeft(3, "0") & "-" & TxtDocumento.Text.PadLeft(6, "0") & "' where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and estado NOT IN (5,6,96,99)")
            BDTools.UpdateRegistrosS("update tbl_ventah set estado=3 where id_terminal=" & Lblterminal & " and id_venta=" & TxtDocumento.Text & " and tipdoc='" & Conexion.TipDoc & "'")
            BDTools.UpdateRegistrosS("CALL sp_Cuentasxcobrar(" & Lblterminal & ", " & TxtDocumento.Text & ", '" & Conexion.TipDoc & "');")
            Dim objApert As Object = Conexion.BuscarDato(String.Format("SELECT id FROM tbl_cajah WHERE estado=0 AND serie={0} ORDER BY id DESC LIMIT 1", Lblterminal), 0)
            If objApert IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(objApert.ToString) Then
                Dim idApert As Integer = 0
                Integer.TryParse(objApert.ToString, idApert)
                If idApert > 0 Then Conexion.IdCajaActiva = idApert
            End If
            ' IMPRIME el ticket del pedido BLOQUEANDO hasta que termine: la gaveta se abre
            ' después (no sale nada mientras el cajero aún puede cancelar) y la ventana no se
            ' cierra mientras se está dibujando el ticket en pantalla
            Try
                Dim pedDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "CajaTickets")
                If Not IO.Directory.Exists(pedDir) Then IO.Directory.CreateDirectory(pedDir)
                InvocaImpresiones.MandaImpresionComprobantes(Conexion.TipDoc, Lblterminal, CInt(TxtDocumento.Text), pedDir, True)
            Catch ex As Exception
                EventLogHelper.LogError("CobrarCaja.ImprimirDocs", ex, String.Format("{0} {1}-{2}", Conexion.TipDoc, Lblterminal, TxtDocumento.Text))
                MessageBox.Show(Me, "El cobro se registró, pero no se pudo imprimir el ticket:" & vbCrLf & ex.Message, _
                                "Impresión", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            Try
                Eprint.AbrirGavetaDeCaja(CInt(Val(Lblterminal.ToString)), "MANUAL", "")
            Catch ex As Exception
                EventLogHelper.LogError("CobrarCaja.ImprimirDocs.Gaveta", ex, Nothing)
            End Try

            DocImpreso = True

            If BDTools.ModoTrabajo = 1 Then
                BDTools.LiberarMesaDePedido(Lblterminal, LblCorrelativo, 0)
            End If

            DocumentoEmis.TicketClear("03")
            DocumentoEmis.CargaPedidosPendientes()
            Me.Enabled = True ' a disabled form is not closed under Mono
            Me.Close()
        Else

            Me.Enabled = True ' a disabled form is not closed under Mono
            Me.Close()

        End If

    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    Private Sub DtTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtTipo.SelectedIndexChanged
        Select Case DtTipo.SelectedValue
            Case "01"
                LblTipDoc.Text = "FACTURA ELECTRÓNICA"
            Case "03"
                LblTipDoc.Text = "BOLETA DE VENTA ELECTRÓNICA"
        End Select
    End Sub
    Private Sub TxtPago_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtPago.KeyDown
        If e.KeyCode = Keys.Enter Then
            CmdGuardar_Click(sender, e)
        End If
        If e.KeyCode = Keys.Escape Then
            CmdSalir_Click(sender, e)
        End If
    End Sub

End Class
