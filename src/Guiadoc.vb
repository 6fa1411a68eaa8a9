Imports MySql.Data.MySqlClient

''' <summary>
''' Guía de remisión (tbl_guiash / tbl_guiasd). La abren RegistrodeGuias (nueva con Tag "Nuevo",
''' o existente con CargaDocumento) y el flujo documentario; GuiaItem agrega sus líneas leyendo
''' TxtSerie, TxtGuia y el almacén de DtAlm.Tag, y luego llama a Cargar.
''' </summary>
Public Class Guiadoc

    ''' <summary>
    ''' Set while fields are filled from code (Limpiar, CargaDocumento) so that
    ''' AutoComplete_ItemSeleccionado does not rebuild the delivery-address list for a customer
    ''' chosen by the program rather than the user.
    ''' </summary>
    Private _cargando As Boolean = False

    ''' <summary>
    ''' Shorthand for building one MySQL parameter, which keeps the many parameterised queries below
    ''' short.
    ''' </summary>
    Private Shared Function P(nombre As String, valor As Object) As MySqlParameter
        Return MySqlParameterHelper.CreateParameter(nombre, valor)
    End Function

    ''' <summary>
    ''' Reads the selected record id that the autocomplete boxes keep in Tag. It returns 0 when Tag
    ''' is Nothing or not an integer, and the rest of the form treats 0 as "nothing selected".
    ''' </summary>
    Private Shared Function TagId(txt As TextBox) As Integer
        Dim v As Integer = 0
        If txt.Tag IsNot Nothing Then Integer.TryParse(txt.Tag.ToString(), v)
        Return v
    End Function

    Private Sub Guiadoc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        LstDetalle.BringToFront()
        ' Only series whose terminal row has tipdoc '09' are offered, which are the same rows
        ' GuardarCabecera draws guide numbers from.
        ConfigurarAutoComplete(TxtSerie, LblDescripcionSerie, "tbl_terminales", "Descripcion", {"Id", "Descripcion"}, Nothing, Nothing, "Estado=1 and tipdoc='09'", 1, False, False)
        ConfigurarAutoComplete(DtAlm, Nothing, "tbl_almacenes", "Descripcion", {"id", "Descripcion"}, Nothing, Nothing, "estado=1", 1, False, True)
        ConfigurarAutoComplete(TxtRucCliente, LblRs, "tbl_clientes", "Nombre", {"ruc", "Nombre"}, Nothing, Nothing, "estado=1", 3, False, False)
        ConfigurarAutoComplete(TxtCamion, Nothing, "tbl_movilidades", "Descripcion", {"id", "Placa"}, Nothing, Nothing, "estado=1", 1, False, True)
        ConfigurarAutoComplete(TxtChofer, Nothing, "tbl_transportistas", "Descripcion", {"id", "Nombres"}, Nothing, Nothing, "estado=1", 1, False, True)
        ' Detached again in FormClosed, so a closed form stops receiving selections.
        AddHandler ItemSeleccionado, AddressOf AutoComplete_ItemSeleccionado
        ' CargaDocumento clears Tag, so a guide loaded before the form is shown is not wiped here
        ' on Load.
        If Convert.ToString(Tag) = "Nuevo" Then Limpiar()
    End Sub

    Private Sub Guiadoc_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        RemoveHandler ItemSeleccionado, AddressOf AutoComplete_ItemSeleccionado
        Dispose()
    End Sub

    Private Sub Limpiar()
        _cargando = True
        ' Each box is emptied together with its Tag, so TagId reads 0 for all of them afterwards.
        For Each t As TextBox In {TxtSerie, TxtGuia, DtAlm, TxtRucCliente, TxtDir, TxtDestino, TxtCamion, TxtChofer, TxtComent}
            EstablecerTextoSilencioso(t, "", Nothing)
        Next
        LblRs.Text = "" : LblDescripcionSerie.Text = "" : LblEstado.Text = "Nueva"
        TxtFecha.Value = Date.Today : TxtFechaPartida.Value = Date.Today
        LstDetalle.Items.Clear()
        ' Unlocks the form; with TxtGuia now empty, Bloquear also re-enables TxtSerie.
        Bloquear(False)
        _cargando = False
    End Sub

    Private Sub Bloquear(opcion As Boolean)
        PnlEncabezado.Enabled = Not opcion
        btnAgregar.Enabled = Not opcion
        btnEliminar.Enabled = Not opcion
        btnGuardar.Enabled = Not opcion
        btnDespachar.Enabled = Not opcion
        ' The series can be changed only while the guide has no number yet; once a number is taken
        ' it is tied to that series.
        TxtSerie.Enabled = TxtGuia.Text.Trim.Length = 0
    End Sub

    Private Sub AutoComplete_ItemSeleccionado(sender As TextBox, e As AutoCompleteEventArgs)
        ' Selecting a customer restricts TxtDir to that customer's delivery addresses. The id is
        ' embedded with backslashes and quotes doubled because the filter is passed as text, not
        ' as a parameter.
        If sender Is TxtRucCliente AndAlso Not _cargando Then
            ConfigurarAutoComplete(TxtDir, Nothing, "vw_cliedirecciones_zona", "Direccion", {"id_direccion", "Direccion"}, Nothing, Nothing,
                                   $"id_cliente='{TxtRucCliente.Text.Replace("\", "\\").Replace("'", "''")}'", 1, False, True)
        End If
        If sender Is TxtCamion Then
            ' The first value returned is used as the driver id assigned to the chosen vehicle.
            ' The driver's name is then looked up by that id.
            Dim chofer = DatabaseHelper.ExecuteScalar("SELECT m.id_chofer, t.Nombres FROM tbl_movilidades m JOIN tbl_transportistas t ON t.id=m.id_chofer WHERE m.id=@m", P("@m", TagId(TxtCamion)))
            ' The vehicle's default driver is filled in only when no driver has been picked yet,
            ' so a manual choice is kept.
            If chofer IsNot Nothing AndAlso Not IsDBNull(chofer) AndAlso TagId(TxtChofer) = 0 Then
                EstablecerTextoSilencioso(TxtChofer, Convert.ToString(DatabaseHelper.ExecuteScalar("SELECT Nombres FROM tbl_transportistas WHERE id=@c", P("@c", chofer))), chofer.ToString())
            End If
        End If
    End Sub

    ''' <summary>Relee las líneas de la guía.</summary>
    Public Sub Cargar()
        ' TryParse leaves 0 on empty text, so an unnumbered guide queries serie 0 and number 0 and
        ' shows no lines.
        Dim serie, guia As Integer
        Integer.TryParse(TxtSerie.Text, serie)
        Integer.TryParse(TxtGuia.Text, guia)
        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
            "SELECT d.Secuencia Item, d.id_articulo Codigo, IFNULL(a.Descripcion,'') Descripcion, IFNULL(a.Umedida,'') UMedida, d.Cantidad " &
            "FROM tbl_guiasd d LEFT JOIN tbl_articulos a ON a.id=d.id_articulo WHERE d.id_terminal=@s AND d.id_venta=@g ORDER BY d.Secuencia",
            P("@s", serie), P("@g", guia))
        LstDetalle.BeginUpdate()
        LstDetalle.Items.Clear()
        ' Columns are created only on the first call, from the query's columns. Descripcion is 360
        ' pixels wide and the other columns 90.
        If LstDetalle.Columns.Count = 0 Then
            For Each c As DataColumn In dt.Columns
                LstDetalle.Columns.Add(c.ColumnName, If(c.ColumnName = "Descripcion", 360, 90))
            Next
        End If
        For Each r As DataRow In dt.Rows
            ' The first column holds Secuencia, which btnEliminar reads back to delete the line.
            Dim it As New ListViewItem(r("Item").ToString())
            it.SubItems.Add(r("Codigo").ToString())
            it.SubItems.Add(r("Descripcion").ToString())
            it.SubItems.Add(r("UMedida").ToString())
            ' The quantity is shown with thousands grouping and two decimals, so 1234.5 appears as
            ' 1,234.50 in a culture that uses a comma for grouping.
            it.SubItems.Add(CDec(r("Cantidad")).ToString("##,##0.00"))
            LstDetalle.Items.Add(it)
        Next
        LstDetalle.EndUpdate()
        LblItems.Text = $"{dt.Rows.Count} ítem(s)"
    End Sub

    Public Sub CargaDocumento(serie As Integer, numero As Integer)
        _cargando = True
        ' Clearing Tag keeps Guiadoc_Load from calling Limpiar over the loaded data if the form is
        ' shown after this call.
        Tag = ""
        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
            "SELECT g.*, IFNULL(t.Descripcion,'') DescSerie, IFNULL(a.Descripcion,'') DescAlm, IFNULL(m.Placa,'') Placa, IFNULL(c.Nombres,'') Chofer " &
            "FROM tbl_guiash g LEFT JOIN tbl_terminales t ON t.id=g.id_terminal AND t.tipdoc='09' LEFT JOIN tbl_almacenes a ON a.id=g.id_almacen " &
            "LEFT JOIN tbl_movilidades m ON m.id=g.id_camion LEFT JOIN tbl_transportistas c ON c.id=g.id_chofer " &
            "WHERE g.id_terminal=@s AND g.id_venta=@g", P("@s", serie), P("@g", numero))
        ' Resets the flag before leaving; otherwise later customer selections would no longer
        ' refresh the address list.
        If dt.Rows.Count = 0 Then
            _cargando = False
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No existe la guía {serie}-{numero}.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        Dim r As DataRow = dt.Rows(0)
        EstablecerTextoSilencioso(TxtSerie, serie.ToString(), serie.ToString())
        LblDescripcionSerie.Text = r("DescSerie").ToString()
        TxtGuia.Text = numero.ToString()
        If Not IsDBNull(r("FechaHora")) Then TxtFecha.Value = CDate(r("FechaHora")).Date
        If Not IsDBNull(r("FechaPartida")) Then TxtFechaPartida.Value = CDate(r("FechaPartida")).Date
        EstablecerTextoSilencioso(DtAlm, r("DescAlm").ToString(), r("id_almacen").ToString())
        EstablecerTextoSilencioso(TxtRucCliente, r("id_cliente").ToString(), Nothing)
        LblRs.Text = r("Cliente").ToString()
        ' The address list is rebuilt here directly, because the handler skips it while _cargando
        ' is set.
        ConfigurarAutoComplete(TxtDir, Nothing, "vw_cliedirecciones_zona", "Direccion", {"id_direccion", "Direccion"}, Nothing, Nothing,
                               $"id_cliente='{r("id_cliente").ToString().Replace("\", "\\").Replace("'", "''")}'", 1, False, True)
        Dim dirTxt = DatabaseHelper.ExecuteScalar("SELECT Direccion FROM vw_cliedirecciones_zona WHERE id_cliente=@c AND id_direccion=@d",
                                                  P("@c", r("id_cliente").ToString()), P("@d", If(IsDBNull(r("DirEntrega")), -1, r("DirEntrega"))))
        EstablecerTextoSilencioso(TxtDir, Convert.ToString(dirTxt), If(IsDBNull(r("DirEntrega")), Nothing, r("DirEntrega").ToString()))
        TxtDestino.Text = r("Tramo2").ToString()
        EstablecerTextoSilencioso(TxtCamion, r("Placa").ToString(), r("id_camion").ToString())
        EstablecerTextoSilencioso(TxtChofer, r("Chofer").ToString(), r("id_chofer").ToString())
        TxtComent.Text = r("Comentarios").ToString()
        ' Example: Estado 1 (as saved by GuardarCabecera) shows "Registrada" and leaves the form
        ' editable. Estado 3 (set by btnDespachar) shows "Despachada" and locks it. Estado 99
        ' shows "Anulada" and, being at least 2, also locks it.
        Dim estado As Integer = If(IsDBNull(r("Estado")), 0, CInt(r("Estado")))
        LblEstado.Text = If(estado = 99, "Anulada", If(estado >= 2, "Despachada", "Registrada"))
        Bloquear(estado >= 2)
        ' Lines are read after TxtSerie and TxtGuia are filled, because Cargar takes its keys from
        ' those boxes.
        Cargar()
        _cargando = False
    End Sub

    ''' <summary>Valida y graba la cabecera; la primera vez toma el número siguiente de la serie 09.</summary>
    Public Function GuardarCabecera() As Boolean
        Dim serie As Integer
        If Not Integer.TryParse(TxtSerie.Text, serie) OrElse serie <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione la serie de la guía.", MessageBoxEffects.MessageType.ErrorType)
            TxtSerie.Focus() : Return False
        End If
        If TagId(DtAlm) = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione el almacén de partida.", MessageBoxEffects.MessageType.ErrorType)
            DtAlm.Focus() : Return False
        End If
        ' The customer is checked here because the INSERT copies its name and payment terms from
        ' tbl_clientes. With no matching ruc, the INSERT ... SELECT would write no row.
        Dim nombre = DatabaseHelper.ExecuteScalar("SELECT Nombre FROM tbl_clientes WHERE ruc=@r", P("@r", TxtRucCliente.Text.Trim))
        If nombre Is Nothing OrElse IsDBNull(nombre) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingrese un destinatario registrado.", MessageBoxEffects.MessageType.ErrorType)
            TxtRucCliente.Focus() : Return False
        End If
        LblRs.Text = nombre.ToString()

        ' A number is taken only on the first save; later saves reuse the number already in
        ' TxtGuia.
        If TxtGuia.Text.Trim.Length = 0 Then
            Dim numero As Integer = DatabaseHelper.RunInTransaction(Function(tx)
                                                                      ' FOR UPDATE locks the series row until the
                                                                      ' transaction ends, so two sessions cannot read the
                                                                      ' same counter. Example: a counter of 120 gives
                                                                      ' guide 121 and stores 121.
                                                                      Dim n = DatabaseHelper.ExecuteScalar(tx, "SELECT correlativo+1 FROM tbl_terminales WHERE id=@s AND tipdoc='09' FOR UPDATE", P("@s", serie))
                                                                      ' An unknown series, or one without tipdoc '09',
                                                                      ' yields 0, which is reported below instead of being
                                                                      ' saved.
                                                                      If n Is Nothing OrElse IsDBNull(n) Then Return 0
                                                                      DatabaseHelper.ExecuteNonQuery(tx, "UPDATE tbl_terminales SET correlativo=@n WHERE id=@s AND tipdoc='09'", P("@n", n), P("@s", serie))
                                                                      Return CInt(n)
                                                                  End Function)
            If numero <= 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"La serie {serie} no tiene correlativo de guías (09).", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If
            TxtGuia.Text = numero.ToString()
            TxtSerie.Enabled = False
        End If

        ' An address with no selected id is stored as NULL.
        Dim dirEntrega As Object = If(TxtDir.Tag Is Nothing OrElse TxtDir.Tag.ToString().Trim.Length = 0, DBNull.Value, TxtDir.Tag)
        ' The key (serie, number) makes this an insert on the first save and an update afterwards.
        ' On update, Estado, totals and user are left unchanged, so saving never reopens a
        ' dispatched guide. The date is stored as the chosen day at the current clock time.
        DatabaseHelper.ExecuteNonQuery(
            "INSERT INTO tbl_guiash (id_terminal, id_venta, FechaHora, id_cliente, Cliente, SubTotal, Impuestos, Total, id_usuario, id_almacen, id_moneda, FechaPartida, Estado, DirEntrega, Tramo2, Comentarios, id_chofer, id_camion, Compromisos, id_tipmov, PesoBruto, id_condpago, oc) " &
            "SELECT @s, @g, @f, c.ruc, c.Nombre, 0, 0, 0, @u, @a, 1, @fp, 1, @d, @t2, @com, @ch, @ca, 'Pendiente', (SELECT id_tipmov FROM tbl_condpago WHERE id=c.id_condpago), 0, c.id_condpago, '' FROM tbl_clientes c WHERE c.ruc=@r " &
            "ON DUPLICATE KEY UPDATE FechaHora=@f, id_cliente=VALUES(id_cliente), Cliente=VALUES(Cliente), id_almacen=@a, FechaPartida=@fp, DirEntrega=@d, Tramo2=@t2, Comentarios=@com, id_chofer=@ch, id_camion=@ca, id_condpago=VALUES(id_condpago), id_tipmov=VALUES(id_tipmov)",
            P("@s", serie), P("@g", CInt(TxtGuia.Text)), P("@f", TxtFecha.Value.Date.Add(Date.Now.TimeOfDay)), P("@u", If(BDTools._usuarioLogueado, "")),
            P("@a", TagId(DtAlm)), P("@fp", TxtFechaPartida.Value.Date), P("@d", dirEntrega), P("@t2", TxtDestino.Text.Trim.ToUpper),
            P("@com", TxtComent.Text.Trim.ToUpper), P("@ch", TagId(TxtChofer)), P("@ca", TagId(TxtCamion)), P("@r", TxtRucCliente.Text.Trim))
        LblEstado.Text = "Registrada"
        Return True
    End Function

    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        ' The header must exist, and hold a number, before GuiaItem can add lines under it.
        ' GuiaItem reads the series, number and warehouse from this form.
        If Not GuardarCabecera() Then Exit Sub
        GuiaItem.ShowDialog()
        Cargar()
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        If MessageBox.Show("¿Desea eliminar el ítem?", "Guía", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        DatabaseHelper.ExecuteNonQuery("DELETE FROM tbl_guiasd WHERE id_terminal=@s AND id_venta=@g AND Secuencia=@q",
                                       P("@s", CInt(TxtSerie.Text)), P("@g", CInt(TxtGuia.Text)), P("@q", CInt(LstDetalle.SelectedItems(0).Text)))
        Cargar()
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If GuardarCabecera() Then MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Guía {TxtSerie.Text}-{TxtGuia.Text} guardada.", MessageBoxEffects.MessageType.Success)
    End Sub

    ''' <summary>Despacha la guía: descarga el almacén (sp_guiatoentrega), la marca despachada y
    ''' genera su XML firmado para el envío desde el registro de guías.</summary>
    Private Sub btnDespachar_Click(sender As Object, e As EventArgs) Handles btnDespachar.Click
        If LstDetalle.Items.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La guía no tiene ítems que trasladar.", MessageBoxEffects.MessageType.ErrorType)
            Exit Sub
        End If
        ' Vehicle, driver and address must be selected before dispatch; empty Tags mean no
        ' selection.
        If TagId(TxtCamion) = 0 OrElse TagId(TxtChofer) = 0 OrElse TxtDir.Tag Is Nothing Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Complete dirección de entrega, vehículo y chofer antes de despachar.", MessageBoxEffects.MessageType.ErrorType)
            Exit Sub
        End If
        ' Saving first ensures the stock movement and the XML use the header as currently shown.
        If Not GuardarCabecera() Then Exit Sub
        If MessageBox.Show($"¿Despachar la guía {TxtSerie.Text}-{TxtGuia.Text}? Se descargará el almacén.", "Guía", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Dim serie As Integer = CInt(TxtSerie.Text), guia As Integer = CInt(TxtGuia.Text)
        ' A result of zero or less stops the process before the state changes, so the guide stays
        ' editable.
        If Conexion.GuiaAentregaAlmacen(serie, guia) <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo registrar la salida de almacén de la guía.", MessageBoxEffects.MessageType.ErrorType)
            Exit Sub
        End If
        ' State 3 is at least 2, so reloading the guide marks it as dispatched and locks the form.
        DatabaseHelper.ExecuteNonQuery("UPDATE tbl_guiash SET Estado=3, Compromisos='Despachado' WHERE id_terminal=@s AND id_venta=@g", P("@s", serie), P("@g", guia))
        Dim firmada As Boolean = False
        ' An XML failure is only logged. The stock movement and the state change above are kept,
        ' and the message then tells the user to regenerate the XML.
        Try
            firmada = Invocador.MakeFileXMLSignPrint("09", serie, guia, Invocador.Creararchivo(TxtRucCliente.Text.Trim, "Documentos", ""), False)
        Catch ex As Exception
            EventLogHelper.LogError("Guiadoc.Despachar: XML", ex, $"{serie}-{guia}")
        End Try
        ' Reloads the saved header and lines and applies the lock for the new state.
        CargaDocumento(serie, guia)
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, If(firmada, $"Guía {serie}-{guia} despachada y firmada.", $"Guía {serie}-{guia} despachada; regenere su XML desde el registro de guías."),
                                               If(firmada, MessageBoxEffects.MessageType.Success, MessageBoxEffects.MessageType.Warning))
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Close()
    End Sub

    Private Sub LstDetalle_KeyDown(sender As Object, e As KeyEventArgs) Handles LstDetalle.KeyDown
        ' The shortcuts respect the buttons' Enabled state, so they do nothing on a locked guide.
        If e.KeyCode = Keys.Delete AndAlso btnEliminar.Enabled Then btnEliminar_Click(sender, e)
        If e.KeyCode = Keys.Insert AndAlso btnAgregar.Enabled Then btnAgregar_Click(sender, e)
    End Sub

End Class
