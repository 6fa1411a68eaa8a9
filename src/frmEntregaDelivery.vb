' Captures the delivery data for one sale (phone, name, optional DNI/RUC, address, district,
' reference and an optional map point) and stores it as one row in tbl_pedidoentrega for the
' terminal and sale pair. On load, Prefill fills the form from three sources in order: the saved
' delivery row, then the client linked to the order by phone, then the same client by document.
' Each later source only fills fields that are still empty. Leaving the phone or document box
' repeats the lookup. Saving validates the fields, upserts the delivery row and then tries to link
' a resolved client to tbl_pedidoh.
Imports System.Text
Imports MySql.Data.MySqlClient

''' <summary>
''' Punto único de captura de datos de entrega (delivery): teléfono, persona, dirección y
''' ubicación en mapa. Persiste en tbl_pedidoentrega (id_terminal, id_venta).
''' Teléfono + nombre + dirección obligatoria + distrito + referencia + ubicación opcional en mapa.
''' </summary>
Public Class frmEntregaDelivery

    ''' <summary>
    ''' _lat and _lng equal to 0 means no map location. A point counts as set only when both are
    ''' nonzero, so a real coordinate of exactly 0 reads as "none".
    ''' </summary>
    Private _lat As Double = 0
    Private _lng As Double = 0
    Private ReadOnly _idTerminal As Integer
    Private ReadOnly _idVenta As Integer
    Private ReadOnly _mesa As String
    ''' <summary>
    ''' Normalized phone used in the last prefill attempt. It is set before the lookup runs, so the
    ''' same number is never looked up twice, even if the first lookup found nothing.
    ''' </summary>
    Private _ultimoNormPrefill As String = ""

    ''' <summary>Teléfono + distrito + dirección completos: se puede cambiar de estado.</summary>
    Public ReadOnly Property Completo As Boolean
        Get
            ' Reads what is already stored through DeliveryEntrega rather than the text boxes, so
            ' unsaved edits in this form do not affect the result.
            Return DeliveryEntrega.EntregaCompleta(_idTerminal, _idVenta)
        End Get
    End Property

    ''' <summary>
    ''' Stores the keys before InitializeComponent. A Nothing table name becomes "".
    ''' </summary>
    Public Sub New(ByVal idTerminal As Integer, ByVal idVenta As Integer, Optional ByVal mesa As String = "")
        _idTerminal = idTerminal
        _idVenta = idVenta
        _mesa = If(mesa, "")
        InitializeComponent()
        ' Handlers are attached by hand after InitializeComponent because the controls exist only
        ' from that point on. Only the Load handler uses a Handles clause.
        AddHandler btnGuardar.Click, AddressOf btnGuardar_Click
        AddHandler btnMapa.Click, AddressOf btnMapa_Click
        AddHandler txtTel.Leave, AddressOf txtTel_Leave
        AddHandler txtDoc.Leave, AddressOf txtDoc_Leave
        ' Cancel closes the form without writing anything, so the stored delivery row stays as it
        ' was.
        AddHandler btnCancelar.Click, Sub()
                                          Me.DialogResult = DialogResult.Cancel
                                          Me.Close()
                                      End Sub
    End Sub

    ''' <summary>Cuando el moso deja el teléfono, busca al cliente recurrente y precarga la dirección.</summary>
    Private Sub txtTel_Leave(ByVal sender As Object, ByVal e As EventArgs)
        AplicarPrefillPorTelefono(txtTel.Text)
    End Sub

    ''' <summary>
    ''' Busca al cliente por su teléfono y COMPLETA sólo los campos vacíos (no pisa lo que ya
    ''' escribió el moso). Es la base del reconocimiento de cliente recurrente.
    ''' </summary>
    Private Sub AplicarPrefillPorTelefono(ByVal telefono As String)
        Try
            Dim norm As String = DeliveryEntrega.NormalizarTelefono(telefono)
            ' Skips short numbers and repeats. For example, leaving the phone box twice with the
            ' same number runs a single lookup, and a value with 5 or fewer normalized characters
            ' never triggers one.
            If norm.Length < 6 OrElse norm = _ultimoNormPrefill Then Exit Sub
            _ultimoNormPrefill = norm

            ' The raw text is passed here, not norm, so DeliveryEntrega.PrefillPorTelefono gets
            ' the number as typed.
            Dim pf As DeliveryEntrega.PrefillEntrega = DeliveryEntrega.PrefillPorTelefono(telefono)
            If pf Is Nothing Then Exit Sub

            ' Tracks whether any field was actually filled, so the "client recognized" notice
            ' appears only when something changed.
            Dim aplico As Boolean = False
            If txtNom.Text.Trim().Length = 0 AndAlso pf.Nombre.Length > 0 Then txtNom.Text = pf.Nombre : aplico = True
            If txtDir.Text.Trim().Length = 0 AndAlso pf.Direccion.Length > 0 Then txtDir.Text = pf.Direccion : aplico = True
            If txtDis.Text.Trim().Length = 0 AndAlso pf.Distrito.Length > 0 Then txtDis.Text = pf.Distrito : aplico = True
            If txtRef.Text.Trim().Length = 0 AndAlso pf.Referencia.Length > 0 Then txtRef.Text = pf.Referencia : aplico = True
            ' The remembered point is used only when the form has no point yet and the stored one
            ' has both coordinates nonzero.
            If _lat = 0 AndAlso _lng = 0 AndAlso pf.Lat <> 0 AndAlso pf.Lng <> 0 Then
                _lat = pf.Lat : _lng = pf.Lng : ActualizarLblGeo() : aplico = True
            End If

            If aplico Then
                Try
                    ' A failure while showing the status-bar notice is swallowed so that it cannot
                    ' cancel the fields already filled.
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Cliente reconocido: dirección de entrega identificada.", MessageBoxEffects.MessageType.Hability)
                Catch
                End Try
            End If
        Catch
            ' La precarga nunca debe romper la captura.
        End Try
    End Sub

#Region "Carga y estilo"
    Private Sub frmEntregaDelivery_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Each cosmetic or keyboard step has its own empty Catch, so a failure in one still lets
        ' Prefill run.
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try
        ' Prioridad al teclado en pantalla: los campos de quien llama aceptan teclado táctil.
        ' Van primero los de mayor frecuencia (en venta en caliente cuenta cada segundo).
        Try : TecladoTactil.EngancharTeclado(New Control() {txtTel, txtNom, txtDir, txtDis, txtRef}) : Catch : End Try
        ' Prefill runs before focus moves to the phone box, so that box already shows any loaded
        ' number.
        Prefill()
        Try : txtTel.Focus() : Catch : End Try
    End Sub

    ''' <summary>
    ''' The steps must stay in this order. The saved row overwrites fields outright, and everything
    ''' after it only fills fields still empty, so a saved delivery always wins over client data.
    ''' </summary>
    Private Sub Prefill()
        Try
            ' (1) Entrega existente para esta venta.
            Dim dtE As DataTable = DatabaseHelper.ExecuteQuery(
                "SELECT IFNULL(Nombres,'') Nombres, IFNULL(Telefono,'') Telefono, " &
                "       IFNULL(Direccion,'') Direccion, IFNULL(Distrito,'') Distrito, IFNULL(referencia,'') referencia, " &
                "       IFNULL(lat,0) lat, IFNULL(lng,0) lng   " &
                "FROM tbl_pedidoentrega WHERE id_terminal=@t AND id_venta=@v",
                New MySqlParameter() {
                    New MySqlParameter("@t", _idTerminal),
                    New MySqlParameter("@v", _idVenta)})
            ' No row means the sale has no saved delivery yet, and the form starts blank apart
            ' from the client steps below.
            If dtE IsNot Nothing AndAlso dtE.Rows.Count > 0 Then
                Dim r As DataRow = dtE.Rows(0)
                txtNom.Text = r("Nombres").ToString()
                txtTel.Text = r("Telefono").ToString()
                txtDir.Text = r("Direccion").ToString()
                txtDis.Text = r("Distrito").ToString()
                txtRef.Text = r("referencia").ToString()
                _lat = Convert.ToDouble(r("lat"))
                _lng = Convert.ToDouble(r("lng"))
                ActualizarLblGeo()
            End If

            ' (2) Deducir lo ya conocido del cliente amarrado al pedido (cliente recurrente).
            Dim clienteRuc As String = ""
            Dim cli As Object = DatabaseHelper.ExecuteScalar(
                "SELECT id_cliente FROM tbl_pedidoh WHERE id_terminal=@t AND id_venta=@v",
                New MySqlParameter() {
                    New MySqlParameter("@t", _idTerminal),
                    New MySqlParameter("@v", _idVenta)})
            ' id_cliente may hold a DNI/RUC, a "CEL" plus digits value, "0" or another value. Null
            ' or DBNull becomes "".
            clienteRuc = If(cli IsNot Nothing AndAlso Not IsDBNull(cli), Convert.ToString(cli).Trim(), "")

            ' DNI/RUC: proviene del cliente amarrado.
            If (clienteRuc.Length = 8 OrElse clienteRuc.Length = 11) AndAlso SoloDigitos(clienteRuc) = clienteRuc Then
                txtDoc.Text = clienteRuc
            End If

            ' Teléfono: o el autocreado del pedido consumidor final (CEL...) o el del cliente amarrado.
            Dim clienteTel As String = ""
            ' An auto-created consumer id such as "CEL987654321" yields the phone "987654321" with
            ' no database lookup.
            If clienteRuc.StartsWith("CEL", StringComparison.OrdinalIgnoreCase) Then
                clienteTel = SoloDigitos(clienteRuc.Substring(3))
            ElseIf clienteRuc.Length > 0 AndAlso clienteRuc <> "0" Then
                Dim telCli As Object = DatabaseHelper.ExecuteScalar(
                    "SELECT IFNULL(telefono_norm,'') FROM tbl_clientes " &
                    "WHERE RUC=@r AND RUC NOT IN (SELECT id FROM tbl_mesas) LIMIT 1",
                    New MySqlParameter() {New MySqlParameter("@r", clienteRuc)})
                clienteTel = If(telCli IsNot Nothing AndAlso Not IsDBNull(telCli), Convert.ToString(telCli).Trim(), "")
            End If
            ' Si el pedido todavía no tiene entrega propia con teléfono, precargar lo conocido.
            If clienteTel.Length >= 6 AndAlso txtTel.Text.Trim().Length = 0 Then
                txtTel.Text = clienteTel
                ' Cliente recurrente: completa nombre/dirección/ubicación de su último delivery.
                AplicarPrefillPorTelefono(clienteTel)
            End If

            ' (3) Cliente reconocido por DOCUMENTO: si el pedido está amarrado a un RUC/DNI
            ' registrado, copiar sus datos al formulario (puente pedido ↔ ficha del cliente).
            If (clienteRuc.Length = 8 OrElse clienteRuc.Length = 11) AndAlso SoloDigitos(clienteRuc) = clienteRuc Then
                CopiarDesdeClientePorDoc(clienteRuc)
            End If
        Catch ex As Exception
            ' Any failure is logged with the sale keys, and the form stays usable with whatever
            ' was already filled.
            EventLogHelper.LogError("frmEntregaDelivery.Prefill", ex, $"t={_idTerminal} v={_idVenta}")
        End Try
    End Sub

    ''' <summary>
    ''' Copia nombre y dirección desde el cliente registrado con ese documento (DNI/RUC),
    ''' sólo en los campos que estén vacíos. Puente entre el pedido y la ficha del cliente.
    ''' </summary>
    Private Sub CopiarDesdeClientePorDoc(ByVal doc As String)
        Try
            ' Separators are dropped before checking length. For example, "4512-3456" becomes
            ' "45123456", which is 8 digits and accepted.
            Dim d As String = SoloDigitos(If(doc, ""))
            If d.Length <> 8 AndAlso d.Length <> 11 Then Exit Sub
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
                "SELECT IFNULL(Nombre,'') Nombre, IFNULL(Direccion,'') Direccion   " &
                "FROM tbl_clientes WHERE RUC=@r AND RUC NOT IN (SELECT id FROM tbl_mesas) LIMIT 1",
                New MySqlParameter() {New MySqlParameter("@r", d)})
            ' An unknown document leaves the form untouched and shows no message.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub
            Dim nom As String = dt.Rows(0)("Nombre").ToString().Trim()
            Dim dir As String = dt.Rows(0)("Direccion").ToString().Trim()
            Dim aplico As Boolean = False
            If txtNom.Text.Trim().Length = 0 AndAlso nom.Length > 0 Then txtNom.Text = nom : aplico = True
            If txtDir.Text.Trim().Length = 0 AndAlso dir.Length > 0 Then txtDir.Text = dir : aplico = True
            ' The notice appears only if the name or address was actually copied into an empty
            ' box.
            If aplico Then
                Try : MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Cliente reconocido por documento: datos copiados al delivery.", MessageBoxEffects.MessageType.Hability) : Catch : End Try
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmEntregaDelivery.CopiarDesdeClientePorDoc", ex, doc)
        End Try
    End Sub

    Private Sub txtDoc_Leave(ByVal sender As Object, ByVal e As EventArgs)
        ' Unlike the phone box, there is no repeat guard here, so each time the box is left a new
        ' query runs.
        CopiarDesdeClientePorDoc(txtDoc.Text)
    End Sub

    Private Sub btnMapa_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Address and district together form the search text for the map. If both are empty, the
        ' text is "".
        Dim dirRef As String = (txtDir.Text.Trim() & " " & txtDis.Text.Trim()).Trim()
        Try
            Using dlg As New frmMapaDireccion(dirRef, _lat, _lng, txtDis.Text.Trim())
                ' The point is taken only when the dialog returns OK and also reports Confirmado.
                ' Any other close keeps the previous point.
                If dlg.ShowDialog(Me) = DialogResult.OK AndAlso dlg.Confirmado Then
                    _lat = dlg.Lat : _lng = dlg.Lng
                    ActualizarLblGeo()
                End If
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("frmEntregaDelivery.Mapa", ex, $"t={_idTerminal} v={_idVenta}")
            ' A map failure is logged and only informs the user. Saving still works without a
            ' location.
            MessageBox.Show(Me, "No se pudo abrir el mapa. Puedes guardar la dirección sin ubicación.",
                "Mapa", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub ActualizarLblGeo()
        ' Uses the same both-nonzero rule as tieneGeo in btnGuardar_Click, so the label matches
        ' what will be saved.
        If _lat <> 0 AndAlso _lng <> 0 Then
            lblGeo.Text = "📍 Ubicación fijada en el mapa"
            lblGeo.ForeColor = Color.FromArgb(39, 174, 96)
        Else
            lblGeo.Text = "Sin ubicación en el mapa (opcional)"
            lblGeo.ForeColor = Color.FromArgb(120, 128, 140)
        End If
    End Sub
#End Region

#Region "Guardar"
    Private Sub btnGuardar_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Both keys must be positive to form the row key. Otherwise nothing is validated or
        ' written.
        If _idTerminal <= 0 OrElse _idVenta <= 0 Then
            MessageBox.Show(Me, "El pedido aún no tiene número. Agrega al menos un ítem antes de registrar la entrega.",
                "Datos de entrega", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' En delivery el pedido DEBE tener teléfono, dirección y distrito: obligatorios.
        Dim tel As String = txtTel.Text.Trim()
        Dim dir As String = txtDir.Text.Trim()
        Dim dis As String = txtDis.Text.Trim()
        ' Only digits are counted. For example, "98-765" has 5 digits and is rejected, while "987
        ' 654" passes.
        If SoloDigitos(tel).Length < 6 Then
            MessageBox.Show(Me, "Ingresa un teléfono de contacto válido (al menos 6 dígitos).",
                "Datos de entrega", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtTel.Focus() : Exit Sub
        End If
        If dir.Length = 0 Then
            MessageBox.Show(Me, "La dirección de entrega es obligatoria en delivery.",
                "Datos de entrega", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtDir.Focus() : Exit Sub
        End If
        If dis.Length = 0 Then
            MessageBox.Show(Me, "Indica el distrito de la entrega.",
                "Datos de entrega", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtDis.Focus() : Exit Sub
        End If

        ' DNI/RUC opcional, pero si lo escribe debe ser documento de verdad (8 o 11 dígitos).
        ' Si el cliente no da documento, el pedido queda con el teléfono como identificador.
        Dim doc As String = SoloDigitos(txtDoc.Text)
        ' Text with no digits, such as "-", is not empty after trimming but has 0 digits, so it is
        ' rejected instead of treated as blank.
        If txtDoc.Text.Trim().Length > 0 AndAlso doc.Length <> 8 AndAlso doc.Length <> 11 Then
            MessageBox.Show(Me, "El DNI es de 8 dígitos y el RUC de 11. Déjalo vacío si el cliente no da documento.",
                "Datos de entrega", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtDoc.Focus() : Exit Sub
        End If
        Try
            ' Without a point, lat, lng and geo_fuente are written as NULL instead of 0.
            Dim tieneGeo As Boolean = _lat <> 0 AndAlso _lng <> 0
            ' When the insert hits an existing key, every column is overwritten with the new
            ' values, so saving again replaces the previous delivery data for that key.
            Dim sql As String =
                "INSERT INTO tbl_pedidoentrega (id_terminal,id_venta,Nombres,Telefono,Direccion,Distrito,referencia,lat,lng,geo_fuente) " &
                "VALUES (@t,@v,@nom,@tel,@dir,@dis,@ref,@lat,@lng,@geo) " &
                "ON DUPLICATE KEY UPDATE Nombres=VALUES(Nombres), Telefono=VALUES(Telefono), " &
                "  Direccion=VALUES(Direccion), Distrito=VALUES(Distrito), referencia=VALUES(referencia), " &
                "  lat=VALUES(lat), lng=VALUES(lng), geo_fuente=VALUES(geo_fuente)"
            DatabaseHelper.ExecuteNonQuery(sql, New MySqlParameter() {
                New MySqlParameter("@t", _idTerminal),
                New MySqlParameter("@v", _idVenta),
                New MySqlParameter("@nom", txtNom.Text.Trim()),
                New MySqlParameter("@tel", tel),
                New MySqlParameter("@dir", dir),
                New MySqlParameter("@dis", dis),
                New MySqlParameter("@ref", txtRef.Text.Trim()),
                New MySqlParameter("@lat", If(tieneGeo, CType(_lat, Object), DBNull.Value)),
                New MySqlParameter("@lng", If(tieneGeo, CType(_lng, Object), DBNull.Value)),
                New MySqlParameter("@geo", If(tieneGeo, CType("mapa", Object), DBNull.Value))})

            ' Cliente reconocido: amarra el pedido al cliente (recurrencia + datos heredados).
            ' Si el moso escribió un DNI/RUC, ese manda; si no, el teléfono identifica al recurrente.
            Dim rucCliente As String = DeliveryEntrega.ResolverClienteParaPedido(txtDoc.Text, tel, txtNom.Text, dir)
            If Not String.IsNullOrWhiteSpace(rucCliente) Then
                Try
                    Dim nombreCli As String = txtNom.Text.Trim()
                    ' When no name was typed, the phone digits serve as the client name.
                    If nombreCli.Length = 0 Then nombreCli = SoloDigitos(tel)
                    ' Si ya existe en el padrón, usar el nombre REGISTRADO.
                    Dim regNombre As Object = DatabaseHelper.ExecuteScalar(
                        "SELECT Nombre FROM tbl_clientes WHERE RUC=@r", New MySqlParameter() {New MySqlParameter("@r", rucCliente)})
                    ' A non-empty registered name replaces the typed one in tbl_pedidoh. The
                    ' delivery row keeps the typed name.
                    If regNombre IsNot Nothing AndAlso Not IsDBNull(regNombre) AndAlso Convert.ToString(regNombre).Trim().Length > 0 Then
                        nombreCli = Convert.ToString(regNombre).Trim()
                    End If
                    ' A failure here is only logged. The delivery row is already saved, and the
                    ' form still reports success and closes.
                    DatabaseHelper.ExecuteNonQuery(
                        "UPDATE tbl_pedidoh SET id_cliente=@ruc, Cliente=@nom WHERE id_terminal=@t AND id_venta=@v",
                        New MySqlParameter() {
                            New MySqlParameter("@ruc", rucCliente),
                            New MySqlParameter("@nom", nombreCli),
                            New MySqlParameter("@t", _idTerminal),
                            New MySqlParameter("@v", _idVenta)})
                Catch ex As Exception
                    EventLogHelper.LogError("frmEntregaDelivery.AmarrarCliente", ex, $"t={_idTerminal} v={_idVenta} ruc={rucCliente}")
                End Try
            End If

            Try
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Dirección de entrega guardada.", MessageBoxEffects.MessageType.Success)
            Catch
            End Try
            ' DialogResult OK is set only after the upsert succeeded, so callers can use it to
            ' tell that a row exists.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' An upsert failure keeps the form open with its data, so the user can retry.
            EventLogHelper.LogError("frmEntregaDelivery.Guardar", ex, $"t={_idTerminal} v={_idVenta}")
            MessageBox.Show(Me, "No se pudo guardar la dirección de entrega:" & vbCrLf & vbCrLf & ex.Message,
                "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns "" for Nothing or empty input. Char.IsDigit also accepts non-ASCII decimal digits,
    ''' which are kept as they are.
    ''' </summary>
    Private Shared Function SoloDigitos(ByVal s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Dim sb As New StringBuilder()
        For Each ch As Char In s
            If Char.IsDigit(ch) Then sb.Append(ch)
        Next
        Return sb.ToString()
    End Function

End Class
