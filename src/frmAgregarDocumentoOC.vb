' A dialog that gathers the details of one document: its type, series and number, dates, attached
' file, amount, currency, status and issuer. Choosing a type changes which fields are shown.
' Whether the type is a key of _codigoSunat decides whether a series is required and whether the
' SUNAT lookup is offered. Fields can be prefilled from an existing document
' (CargarDatosParaEdicion), from a row of tbl_compras_cabecera, or from the SUNAT lookup through
' JalraLiaApiClient. On save the form validates, copies the controls into its public properties
' and closes with DialogResult.OK, and the caller then reads those properties.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports RalraLio.JalraLia

Partial Public Class frmAgregarDocumentoOC

    ''' <summary>
    ''' TipoDocumento through Moneda are written only by btnGuardar_Click, right before the dialog
    ''' closes with OK, so they hold meaningful values only after that result.
    ''' </summary>
    Public Property TipoDocumento As String
    Public Property NumeroDocumento As String
    Public Property FechaDocumento As Date?
    Public Property FechaRecepcion As Date?
    Public Property ArchivoRuta As String
    Public Property NombreArchivo As String
    Public Property TamanoArchivo As Integer?
    Public Property Observaciones As String
    Public Property Estado As String
    Public Property RucEmisor As String
    Public Property RazonSocial As String
    Public Property Monto As Decimal
    Public Property Moneda As String
    ''' <summary>
    ''' Stays 0 unless CargarDatosDesdeCompra loads a purchase. It is not reset if the user later
    ''' edits the loaded fields by hand.
    ''' </summary>
    Public Property IdCompraVinculada As Integer = 0
    ''' <summary>
    ''' Passed to SelectorCompraCxP when the purchase search is opened. The default is 0.
    ''' </summary>
    Public Property IdProveedorContexto As Integer = 0
    ''' <summary>
    ''' A value above 0 is what lets CargarDatosParaEdicion run; the caller sets it first.
    ''' </summary>
    Public Property IdDocumentoEditar As Integer = 0

    ''' <summary>
    ''' Key is the caption shown in the combo and Value is the internal code that gets saved. List
    ''' order is combo order, so "Factura" is the default selection. The Value codes are compared
    ''' with the tipo_documento column and with the keys of _codigoSunat.
    ''' </summary>
    Private ReadOnly _tiposDocumento As New List(Of KeyValuePair(Of String, String)) From {
        New KeyValuePair(Of String, String)("Factura", "FACTURA"),
        New KeyValuePair(Of String, String)("Boleta de Venta", "BOLETA"),
        New KeyValuePair(Of String, String)("Nota de Credito", "NOTA_CREDITO"),
        New KeyValuePair(Of String, String)("Nota de Debito", "NOTA_DEBITO"),
        New KeyValuePair(Of String, String)("Documento Extranjero", "DOCUMENTO_EXTRANJERO"),
        New KeyValuePair(Of String, String)("Pedimento", "PEDIMENTO"),
        New KeyValuePair(Of String, String)("Factura Commercial", "FACTURA_COMMERCIAL"),
        New KeyValuePair(Of String, String)("Packing List", "PACKING_LIST"),
        New KeyValuePair(Of String, String)("Bill of Lading", "BILL_OF_LADING"),
        New KeyValuePair(Of String, String)("Certificado de Origen", "CERTIFICADO_ORIGEN"),
        New KeyValuePair(Of String, String)("Seguro", "SEGURO"),
        New KeyValuePair(Of String, String)("Cert. de Calidad", "CERTIFICADO_CALIDAD"),
        New KeyValuePair(Of String, String)("Otros", "OTROS")
    }

    ''' <summary>
    ''' Maps internal codes to SUNAT voucher codes. Being a key here makes the series visible and
    ''' required and enables the lookup. MapearTipoSunatAEnum does the reverse mapping, so the two
    ''' must change together.
    ''' </summary>
    Private ReadOnly _codigoSunat As New Dictionary(Of String, String) From {
        {"FACTURA", "01"}, {"BOLETA", "03"}, {"NOTA_CREDITO", "07"}, {"NOTA_DEBITO", "08"}
    }

    Public Sub New()
        InitializeComponent()
        ' Combos are filled before AjustarCamposPorTipo, which reads the selected type. Handlers
        ' are attached afterwards, so binding the DataSource does not fire
        ' cmbTipoDocumento_SelectedIndexChanged during construction.
        InicializarCombos()
        AjustarCamposPorTipo()
        AddHandler cmbTipoDocumento.SelectedIndexChanged, AddressOf cmbTipoDocumento_SelectedIndexChanged
        AddHandler btnSeleccionarArchivo.Click, AddressOf btnSeleccionarArchivo_Click
        AddHandler btnConsultarSunat.Click, AddressOf btnConsultarSunat_Click
        AddHandler btnBuscarCxP.Click, AddressOf btnBuscarCxP_Click
        AddHandler btnGuardar.Click, AddressOf btnGuardar_Click
        AddHandler btnCancelar.Click, AddressOf btnCancelar_Click
        AddHandler Me.KeyDown, AddressOf frmAgregarDocumentoOC_KeyDown
    End Sub

    ''' <summary>
    ''' The caller must set IdDocumentoEditar before calling this. Load errors are logged and shown,
    ''' and saving is disabled; the dialog keeps whatever fields were already filled.
    ''' </summary>
    Public Sub CargarDatosParaEdicion()
        If IdDocumentoEditar <= 0 Then Return

        Try
            Dim repo As New DocumentosGastosRepository()
            Dim row As DataRow = repo.ObtenerDocumentoPorId(IdDocumentoEditar)
            If row Is Nothing Then Return

            ' The stored code is matched against each item's Value. If nothing matches, the combo
            ' keeps its current selection ("Factura" by default).
            Dim tipoDoc As String = If(row.IsNull("tipo_documento"), "", row("tipo_documento").ToString())

            For i As Integer = 0 To cmbTipoDocumento.Items.Count - 1
                Dim item = DirectCast(cmbTipoDocumento.Items(i), KeyValuePair(Of String, String))
                If item.Value = tipoDoc Then
                    ' This fires cmbTipoDocumento_SelectedIndexChanged, which shows or hides the
                    ' series and issuer fields before they are filled below.
                    cmbTipoDocumento.SelectedIndex = i
                    Exit For
                End If
            Next

            Dim numeroDoc As String = If(row.IsNull("numero_documento"), "", row("numero_documento").ToString())
            ' Splits at the first hyphen, the same joiner btnGuardar_Click uses. For example,
            ' "F001-123-4" gives series "F001" and number "123-4". Without a hyphen the series box
            ' is left untouched.
            If numeroDoc.Contains("-") Then
                Dim partes = numeroDoc.Split("-"c)
                txtSerie.Text = partes(0)
                txtNumero.Text = String.Join("-", partes.Skip(1))
            Else
                txtNumero.Text = numeroDoc
            End If

            If Not row.IsNull("fecha_documento") Then dtpFechaEmision.Value = Convert.ToDateTime(row("fecha_documento"))
            If Not row.IsNull("fecha_recepcion") Then dtpFechaRecepcion.Value = Convert.ToDateTime(row("fecha_recepcion"))

            If Not row.IsNull("archivo_ruta") Then txtArchivoRuta.Text = row("archivo_ruta").ToString()

            If Not row.IsNull("observaciones") Then txtObservaciones.Text = row("observaciones").ToString()

            ' A null status falls back to PENDIENTE. A status not in the list leaves the current
            ' selection unchanged.
            Dim estado As String = If(row.IsNull("estado_documento"), "PENDIENTE", row("estado_documento").ToString())
            For i As Integer = 0 To cmbEstado.Items.Count - 1
                If cmbEstado.Items(i).ToString() = estado Then
                    cmbEstado.SelectedIndex = i
                    Exit For
                End If
            Next

            Me.Text = $"Editar documento #{IdDocumentoEditar}"
            lblTitulo.Text = "Editar Documento"

        Catch ex As Exception
            EventLogHelper.LogError("CargarDatosParaEdicion", ex, $"id={IdDocumentoEditar}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar el documento: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            btnGuardar.Enabled = False
        End Try
    End Sub

    Private Sub InicializarCombos()
        ' Binding to KeyValuePair items means SelectedItem is a KeyValuePair, which
        ' ValorTipoSeleccionado and the matching loops cast back.
        cmbTipoDocumento.DisplayMember = "Key"
        cmbTipoDocumento.ValueMember = "Value"
        cmbTipoDocumento.DataSource = _tiposDocumento
        cmbTipoDocumento.SelectedIndex = 0

        ' Plain string items. btnGuardar_Click saves SelectedItem.ToString(), and
        ' CargarDatosDesdeCompra selects a currency only on an exact, case-sensitive match.
        cmbMoneda.Items.AddRange(New Object() {"PEN", "USD", "EUR"})
        cmbMoneda.SelectedIndex = 0

        cmbEstado.Items.AddRange(New Object() {"PENDIENTE", "RECIBIDO", "REVISADO", "APROBADO", "RECHAZADO"})
        cmbEstado.SelectedIndex = 0
    End Sub

    Private Sub AjustarCamposPorTipo()
        Dim tipoValue As String = ValorTipoSeleccionado()

        ' Only FACTURA, BOLETA, NOTA_CREDITO and NOTA_DEBITO count as SUNAT types. For example,
        ' PEDIMENTO hides series, issuer and lookup. DOCUMENTO_EXTRANJERO shows the issuer fields
        ' with other captions but no series or lookup. Hidden text boxes keep their text, and
        ' btnGuardar_Click still reads the issuer boxes.
        Dim esTipoSunat As Boolean = _codigoSunat.ContainsKey(tipoValue)
        Dim esExtranjero As Boolean = (tipoValue = "DOCUMENTO_EXTRANJERO")

        lblSerie.Visible = esTipoSunat
        txtSerie.Visible = esTipoSunat
        lblRucEmisor.Visible = esTipoSunat OrElse esExtranjero
        txtRucEmisor.Visible = esTipoSunat OrElse esExtranjero
        lblRazonSocial.Visible = esTipoSunat OrElse esExtranjero
        txtRazonSocial.Visible = esTipoSunat OrElse esExtranjero

        btnConsultarSunat.Visible = esTipoSunat
        lblEstadoSunat.Visible = esTipoSunat

        If esExtranjero Then
            lblRucEmisor.Text = "Identificador emisor:"
            lblRazonSocial.Text = "Nombre del emisor:"
        Else
            lblRucEmisor.Text = "RUC Emisor:"
            lblRazonSocial.Text = "Razon social:"
        End If
    End Sub

    Private Function ValorTipoSeleccionado() As String
        ' Returns "" when nothing is selected. "" is not a key of _codigoSunat, so callers treat
        ' it as a non-SUNAT type.
        If cmbTipoDocumento.SelectedItem Is Nothing Then Return ""
        Return DirectCast(cmbTipoDocumento.SelectedItem, KeyValuePair(Of String, String)).Value
    End Function

    Private Sub cmbTipoDocumento_SelectedIndexChanged(sender As Object, e As EventArgs)
        AjustarCamposPorTipo()
        ' Clears the previous lookup result so a status from another type is not left on screen.
        lblEstadoSunat.ForeColor = Color.Gray
        lblEstadoSunat.Text = ""
    End Sub

    Private Sub btnSeleccionarArchivo_Click(sender As Object, e As EventArgs)
        Try
            Using ofd As New OpenFileDialog()
                ofd.Filter = "Documentos (*.pdf;*.xml;*.jpg;*.png)|*.pdf;*.xml;*.jpg;*.png|Todos los archivos (*.*)|*.*"
                ofd.Title = "Seleccionar archivo adjunto"
                ' Opens in the user's Personal (Documents) folder. The second filter entry still
                ' allows any file.
                ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                If ofd.ShowDialog(Me) = DialogResult.OK Then
                    txtArchivoRuta.Text = ofd.FileName
                End If
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("btnSeleccionarArchivo_Click", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo abrir el selector de archivo: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub MostrarEstadoSunat(mensaje As String, exitoso As Boolean?)
        ' Messages over 120 characters are cut to 120 plus an ellipsis, and the full text is kept
        ' in Tag. A 200-character failure, for example, shows 120 characters in the label and also
        ' sends the full text to Main.LblMensaje as a warning. Every caller passes a literal or
        ' interpolated string, so mensaje is never Nothing.
        If mensaje.Length > 120 Then
            lblEstadoSunat.Text = mensaje.Substring(0, 120) & "…"
            lblEstadoSunat.Tag = mensaje
            If exitoso.HasValue AndAlso Not exitoso.Value Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, mensaje, MessageBoxEffects.MessageType.Warning)
            End If
        Else
            lblEstadoSunat.Text = mensaje
            lblEstadoSunat.Tag = Nothing
        End If

        ' Three states: Nothing means in progress (orange), True means success (green), False
        ' means failure (red).
        If Not exitoso.HasValue Then
            lblEstadoSunat.ForeColor = Color.DarkOrange
        ElseIf exitoso.Value Then
            lblEstadoSunat.ForeColor = Color.Green
        Else
            lblEstadoSunat.ForeColor = Color.Red
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs)
        If Not Validar() Then Return

        TipoDocumento = ValorTipoSeleccionado()
        Dim esSunatType = _codigoSunat.ContainsKey(TipoDocumento)
        ' Series and number are joined only for SUNAT types with a series. For example, "F001" and
        ' "00012" give "F001-00012". For other types any leftover series text is ignored.
        ' CargarDatosParaEdicion splits on the same hyphen.
        NumeroDocumento = If(esSunatType AndAlso Not String.IsNullOrWhiteSpace(txtSerie.Text),
                             $"{txtSerie.Text.Trim()}-{txtNumero.Text.Trim()}",
                             txtNumero.Text.Trim())
        ' .Date drops the time part of the pickers.
        FechaDocumento = dtpFechaEmision.Value.Date
        FechaRecepcion = dtpFechaRecepcion.Value.Date

        Dim rutaBrutaObjetivo = txtArchivoRuta.Text.Trim()
        ' The path is kept only if the file exists at save time. Otherwise path, name and size all
        ' become Nothing, so a typed path to a missing file is not stored.
        If Not String.IsNullOrWhiteSpace(rutaBrutaObjetivo) AndAlso File.Exists(rutaBrutaObjetivo) Then
            ArchivoRuta = rutaBrutaObjetivo
            NombreArchivo = Path.GetFileName(rutaBrutaObjetivo)
            ' The size is in bytes, read from the file system at this moment.
            TamanoArchivo = CInt(New FileInfo(rutaBrutaObjetivo).Length)
        Else
            ArchivoRuta = Nothing
            NombreArchivo = Nothing
            TamanoArchivo = Nothing
        End If

        Observaciones = txtObservaciones.Text.Trim()
        Estado = If(cmbEstado.SelectedItem IsNot Nothing, cmbEstado.SelectedItem.ToString(), "PENDIENTE")
        RucEmisor = txtRucEmisor.Text.Trim()
        RazonSocial = txtRazonSocial.Text.Trim()
        Moneda = If(cmbMoneda.SelectedItem IsNot Nothing, cmbMoneda.SelectedItem.ToString(), "PEN")
        ' On a parse failure Monto is left at 0. Both TryParse and the "N2" text from
        ' CargarDatosDesdeCompra use the current culture, so a value like "1,234.50" parses back
        ' where comma is the group separator.
        Decimal.TryParse(txtMonto.Text, Monto)

        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs)
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Function Validar() As Boolean
        ' Checks run in order: type, then number, then series for SUNAT types. The first failure
        ' shows a warning, focuses its control and returns False.
        If cmbTipoDocumento.SelectedIndex < 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione el tipo de documento.", MessageBoxEffects.MessageType.Warning)
            cmbTipoDocumento.Focus()
            Return False
        End If
        If String.IsNullOrWhiteSpace(txtNumero.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingrese el numero de documento.", MessageBoxEffects.MessageType.Warning)
            txtNumero.Focus()
            Return False
        End If
        Dim tipo = ValorTipoSeleccionado()
        If _codigoSunat.ContainsKey(tipo) AndAlso String.IsNullOrWhiteSpace(txtSerie.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingrese la serie del comprobante.", MessageBoxEffects.MessageType.Warning)
            txtSerie.Focus()
            Return False
        End If
        Return True
    End Function

    Private Sub frmAgregarDocumentoOC_KeyDown(sender As Object, e As KeyEventArgs)
        ' Calls the cancel handler directly with Nothing arguments, which it does not use.
        If e.KeyCode = Keys.Escape Then btnCancelar_Click(Nothing, Nothing)
    End Sub

    Private Sub btnBuscarCxP_Click(sender As Object, e As EventArgs)
        ' Using disposes the selector. Only a positive selected id triggers loading.
        Using selector As New SelectorCompraCxP(IdProveedorContexto)
            If selector.ShowDialog(Me) = DialogResult.OK AndAlso selector.IdCompraSeleccionada > 0 Then
                CargarDatosDesdeCompra(selector.IdCompraSeleccionada)
            End If
        End Using
    End Sub

    Private Sub CargarDatosDesdeCompra(idCompra As Integer)
        Try
            Dim sql = "SELECT tipo_doc, serie, numero, fecha_emision, ruc_proveedor, " &
                    "       razon_social, total, moneda " &
                    "  FROM tbl_compras_cabecera WHERE id=@id LIMIT 1"

            ' The purchase id is passed as a parameter rather than concatenated into the SQL.
            Dim dt = DatabaseHelper.ExecuteQuery(sql,
                        {MySqlParameterHelper.CreateIntParameter("@id", idCompra)})

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se encontró la compra seleccionada.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            Dim r = dt.Rows(0)
            ' tipo_doc holds a SUNAT code. For example, "01" becomes FACTURA, and selecting it
            ' makes the series box visible before it is filled. Unknown codes select "Otros".
            Dim tipoDocSunat As String = r("tipo_doc").ToString()
            Dim tipoDocEnum As String = MapearTipoSunatAEnum(tipoDocSunat)
            SeleccionarTipoEnComboPorCodigo(tipoDocEnum)

            ' DBNull.ToString() yields "", so null columns clear these boxes.
            txtSerie.Text = r("serie").ToString()
            txtNumero.Text = r("numero").ToString()

            If Not IsDBNull(r("fecha_emision")) Then dtpFechaEmision.Value = Convert.ToDateTime(r("fecha_emision"))

            txtRucEmisor.Text = r("ruc_proveedor").ToString()
            txtRazonSocial.Text = r("razon_social").ToString()

            ' A null total makes Convert.ToDecimal throw, which the Catch reports. "N2" adds group
            ' separators, so 1234.5 shows as "1,234.50" in en-US.
            txtMonto.Text = Convert.ToDecimal(r("total")).ToString("N2")

            Dim monedaCmp As String = r("moneda").ToString()
            ' An unknown currency leaves the current selection.
            If cmbMoneda.Items.Contains(monedaCmp) Then cmbMoneda.SelectedItem = monedaCmp

            ' Set only after every field has loaded, so an exception earlier leaves the previous
            ' link in place.
            IdCompraVinculada = idCompra
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Documento vinculado a la compra. Al guardar, se enlazará con esta OC.", MessageBoxEffects.MessageType.Success)

        Catch ex As Exception
            EventLogHelper.LogError("CargarDatosDesdeCompra", ex, idCompra.ToString())
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar la compra: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' The inverse of _codigoSunat. Any other code, including "", maps to OTROS.
    ''' </summary>
    Private Function MapearTipoSunatAEnum(tipoSunat As String) As String
        Select Case tipoSunat
            Case "01" : Return "FACTURA"
            Case "03" : Return "BOLETA"
            Case "07" : Return "NOTA_CREDITO"
            Case "08" : Return "NOTA_DEBITO"
            Case Else : Return "OTROS"
        End Select
    End Function

    Private Sub SeleccionarTipoEnComboPorCodigo(codigo As String)
        For i As Integer = 0 To cmbTipoDocumento.Items.Count - 1
            Dim item = cmbTipoDocumento.Items(i)
            ' The TypeOf test guards the cast. With no match, the selection stays as it was.
            If TypeOf item Is KeyValuePair(Of String, String) Then
                Dim kvp = DirectCast(item, KeyValuePair(Of String, String))
                If kvp.Value = codigo Then
                    cmbTipoDocumento.SelectedIndex = i
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' An Async Sub so it can serve as a Click handler. ConsultarEnSunatAsync catches errors from
    ''' the API calls itself.
    ''' </summary>
    Private Async Sub btnConsultarSunat_Click(sender As Object, e As EventArgs)
        Await ConsultarEnSunatAsync()
    End Sub

    Private Async Function ConsultarEnSunatAsync() As Task
        Dim tipoValue = ValorTipoSeleccionado()
        Dim codigoSunat As String = Nothing
        ' Gets the SUNAT code, for example FACTURA gives "01". Non-SUNAT types stop here.
        If Not _codigoSunat.TryGetValue(tipoValue, codigoSunat) Then
            MostrarEstadoSunat("Solo disponible para Factura, Boleta, NC y ND.", False)
            Return
        End If

        Dim rucEmisor As String = txtRucEmisor.Text.Trim()
        Dim serie As String = txtSerie.Text.Trim()
        Dim numero As String = txtNumero.Text.Trim()

        ' Checks the trimmed length only; the characters are not checked to be digits.
        If String.IsNullOrWhiteSpace(rucEmisor) OrElse rucEmisor.Length <> 11 Then
            MostrarEstadoSunat("Ingrese el RUC del emisor (11 digitos).", False)
            txtRucEmisor.Focus()
            Return
        End If
        If String.IsNullOrWhiteSpace(serie) Then
            MostrarEstadoSunat("Ingrese la serie del comprobante.", False)
            txtSerie.Focus()
            Return
        End If
        If String.IsNullOrWhiteSpace(numero) Then
            MostrarEstadoSunat("Ingrese el numero del comprobante.", False)
            txtNumero.Focus()
            Return
        End If

        ' Disabled so overlapping lookups cannot start. The Finally block re-enables it even after
        ' the early Return on a failed lookup.
        btnConsultarSunat.Enabled = False
        MostrarEstadoSunat("Consultando SUNAT...", Nothing)

        Try
            Dim client = JalraLiaApiClient.ObtenerInstancia()
            ' In WinForms, code after Await resumes on the UI thread, so the controls below are
            ' updated directly.
            Dim resultado = Await client.ConsultarComprobanteAsync(rucEmisor, codigoSunat, serie, numero)

            If Not resultado.Exitoso Then
                MostrarEstadoSunat($"X {resultado.MensajeError}", False)
                Return
            End If

            If Not String.IsNullOrWhiteSpace(resultado.FechaEmision) Then
                Dim fechaP As Date
                ' A date that cannot be parsed is ignored and the picker keeps its value.
                If Date.TryParse(resultado.FechaEmision, fechaP) Then dtpFechaEmision.Value = fechaP
            End If
            ' A total of zero or less leaves txtMonto unchanged. "0.00" writes no group
            ' separators.
            If resultado.MontoTotal > 0 Then
                txtMonto.Text = resultado.MontoTotal.ToString("0.00")
            End If

            ' The taxpayer lookup runs only when the name box is empty, so a name typed in or
            ' loaded from a purchase is kept.
            If String.IsNullOrWhiteSpace(txtRazonSocial.Text) Then
                Dim contrib = Await client.ConsultarContribuyenteAsync(rucEmisor)
                If contrib.Exitoso Then
                    txtRazonSocial.Text = contrib.RazonSocial
                End If
            End If

            Dim estadoCpe As String = If(String.IsNullOrWhiteSpace(resultado.EstadoCpe), "", resultado.EstadoCpe)
            MostrarEstadoSunat($"OK {estadoCpe} | {resultado.DescripcionEstado}", True)

            ' The question and the download both run inside the Try, so the button stays disabled
            ' until the download finishes.
            If resultado.TieneXml Then
                Dim respuesta = MessageBox.Show("SUNAT tiene el XML disponible." & Environment.NewLine & "Desea descargarlo y adjuntarlo automaticamente?", "XML disponible", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If respuesta = DialogResult.Yes Then
                    Await DescargarXmlYAdjuntarAsync(rucEmisor, codigoSunat, serie, numero)
                End If
            End If

        Catch ex As Exception
            MostrarEstadoSunat($"Error: {ex.Message}", False)
        Finally
            btnConsultarSunat.Enabled = True
        End Try
    End Function

    ''' <summary>
    ''' The path returned in RutaArchivo goes into txtArchivoRuta. btnGuardar_Click stores it only
    ''' if the file still exists at save time.
    ''' </summary>
    Private Async Function DescargarXmlYAdjuntarAsync(ruc As String, codigoSunat As String, serie As String, numero As String) As Task
        MostrarEstadoSunat("Descargando XML...", Nothing)
        Try
            Dim client = JalraLiaApiClient.ObtenerInstancia()
            Dim resultado = Await client.DescargarXmlAArchivoAsync(ruc, codigoSunat, serie, numero, Nothing)
            If resultado.Exitoso Then
                txtArchivoRuta.Text = resultado.RutaArchivo
                MostrarEstadoSunat("OK XML descargado y adjuntado.", True)
            Else
                MostrarEstadoSunat($"No se pudo descargar XML: {resultado.MensajeError}", False)
            End If
        Catch ex As Exception
            MostrarEstadoSunat($"Error al descargar XML: {ex.Message}", False)
        End Try
    End Function

End Class
