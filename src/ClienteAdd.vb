' Handles the form for adding or editing a customer, keyed by the document number typed in TxtRuc.
' Each change to that number runs LoadCliente, which fills the fields from tbl_clientes (or first
' swaps a phone number for its stored document) and loads the WhatsApp consent state. Setting
' TxtUbigeo runs a place lookup that colours the district labels yellow or red, and CmdSave_Click
' treats yellow as the sign of a valid location. Saving inserts or updates by RUC, using the
' id_cliente kept in TxtRuc.Tag for updates, then stores consent only if the checkbox changed.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio.BDTools
Public Class ClienteAdd
    ''' <summary>
    ''' Builds a copy of the text in which each character outside the allowed set (space, digits,
    ''' and letters including ñ and Ñ) is replaced by sustituirPor. Characters are read one at a
    ''' time through this class's own Mid rather than Strings.Mid.
    ''' </summary>
    Public Function ClearChar(ByVal cadenaTexto As String, ByVal sustituirPor As String) As String
        Dim caracter  As String = ""
        Dim resultado As String
        Dim letra As String
        Dim longit As String = 0
        longit = CStr(Len(cadenaTexto))
        If CDbl(longit) > 0 Then
            Dim permitido As String = " 0123456789abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZ"
            For i = 1 To CInt(longit)
                letra = Mid(cadenaTexto, i, 1)
                If InStr(permitido, letra, CompareMethod.Binary) <> 0 Then
                    caracter = letra
                Else
                    caracter = sustituirPor
                End If
                resultado = resultado & caracter
            Next i
        End If
        ' For empty input the loop never runs and resultado stays Nothing.
        Return resultado
    End Function

    ''' <summary>
    ''' Pads the text with spaces to at least 100 characters and takes a zero-based Substring, so
    ''' reading past the end returns spaces instead of throwing. For example, ("AB", 0, 1) gives "A"
    ''' and ("AB", 5, 1) gives " ".
    ''' </summary>
    Function Mid(ByVal param As String, ByVal startIndex As Integer, ByVal length As Integer) As String
        ' Create something to hold the result.
        Dim result As String
        ' Pad the string to 100 characters.
        result = param.PadRight(100, " "c)
        result = result.Substring(startIndex, length)
        Return result
    End Function

    ''' <summary>
    ''' Closes the form without saving; when the form was opened with Tag "Form", it also empties
    ''' DocumentoEmis.FLPOrdenes.
    ''' </summary>
    Private Sub CmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Dispose()
        If Me.Tag = "Form" Then
            DocumentoEmis.FLPOrdenes.Controls.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Each GotFocus handler records the focused box in the shared LastControl.
    ''' </summary>
    Private Sub TxtRuc_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtRuc.GotFocus
        LastControl = TxtRuc
    End Sub

    Private Sub TxtNom_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtNom.GotFocus
        LastControl = TxtNom
    End Sub

    Private Sub txtDir_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDir.GotFocus
        LastControl = txtDir
    End Sub

    ''' <summary>
    ''' On Enter, opens the Buscar dialog, searching countries when the document starts with "ND"
    ''' and Peruvian ubigeo codes otherwise.
    ''' </summary>
    Private Sub TxtUbigeo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtUbigeo.KeyDown
        If e.KeyCode = Keys.Enter Then
            LastControl = TxtUbigeo
            If Strings.Left(TxtRuc.Text, 2) = "ND" Then
                Buscar.Tag = "Pais"
            Else
                Buscar.Tag = "Ubigeo"
            End If
            Buscar.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Resolves the code in TxtUbigeo into district, province, region and country. For an "ND"
    ''' document, the country row's Nombre fills all four labels.
    ''' </summary>
    Private Sub TxtUbigeo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtUbigeo.TextChanged
        Dim DS As New DataSet
        If Strings.Left(TxtRuc.Text, 2) = "ND" Then
            DS = CargaDS("SELECT Nombre Distrito, Nombre provincia, Nombre Region, Nombre Pais FROM tbl_upaises WHERE Id='" & SqlTxt(TxtUbigeo.Text) & "'")
        Else
            DS = CargaDS("SELECT * FROM vw_ubigeo WHERE Id='" & SqlTxt(TxtUbigeo.Text) & "'")
        End If
        ' Only an exact single match counts as valid; yellow labels are what CmdSave_Click checks
        ' before saving, and red means no match or more than one.
        If DS.Tables(0).Rows.Count = 1 Then
            Me.LblDistrito.Text = DS.Tables(0).Rows(0).Item("Distrito")
            Me.Lblprovincia.Text = DS.Tables(0).Rows(0).Item("Provincia")
            Me.LblRegion.Text = DS.Tables(0).Rows(0).Item("Region")
            Me.lblPais.Text = DS.Tables(0).Rows(0).Item("Pais")
            Me.LblDistrito.BackColor = Color.Yellow
            Me.Lblprovincia.BackColor = Color.Yellow
            Me.LblRegion.BackColor = Color.Yellow
            Me.lblPais.BackColor = Color.Yellow
        Else
            Me.LblDistrito.Text = ""
            Me.Lblprovincia.Text = ""
            Me.LblRegion.Text = ""
            Me.lblPais.Text = ""
            Me.LblDistrito.BackColor = Color.Red
            Me.Lblprovincia.BackColor = Color.Red
            Me.LblRegion.BackColor = Color.Red
            Me.lblPais.BackColor = Color.Red
        End If
        DS.Dispose()
    End Sub

    Private Sub TxtRuc_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtRuc.LostFocus
        LoadCliente()
    End Sub
    ''' <summary>
    ''' Holds the last document number loaded, so the LostFocus call after TextChanged does not
    ''' query again for the same text.
    ''' </summary>
    Private _ultimoRucCargado As String = Nothing
    Private Sub LoadCliente()
        If _ultimoRucCargado IsNot Nothing AndAlso _ultimoRucCargado = TxtRuc.Text Then Exit Sub
        _ultimoRucCargado = TxtRuc.Text

        ' --- Autocompletado por telefono: si el usuario escribio un numero 9-digitos
        ' y existe en tbl_clientes, resolvemos el documento real para usar en la busqueda.
        Dim telDigits = TxtRuc.Text.Trim()
        ' A value such as "912345678" (nine digits starting with 9) is treated as a phone number.
        ' The regex lets only digits reach this query, so it is built without SqlTxt.
        If System.Text.RegularExpressions.Regex.IsMatch(telDigits, "^9\d{8}$") Then
            ' Numbers that start with "CEL" sort after real document numbers, because the false
            ' LIKE result orders first; among the rest, the highest Estado wins.
            Dim dniPorTel = Conexion.BuscarDato(
                "SELECT RUC FROM tbl_clientes " &
                "WHERE telefono_norm='" & telDigits & "' " &
                "AND RUC NOT IN (SELECT id FROM tbl_mesas) " &
                "ORDER BY (RUC LIKE 'CEL%') ASC, Estado DESC LIMIT 1", 0)
            Dim dniStr As String = If(dniPorTel Is Nothing OrElse IsDBNull(dniPorTel), "",
                                     Convert.ToString(dniPorTel).Trim())
            If dniStr.Length > 0 Then
                ' Setting the text raises TxtRuc_TextChanged, which runs LoadCliente again with
                ' the real document, so this pass stops here.
                TxtRuc.Text = dniStr
                Exit Sub
            End If
        End If

        Dim DS2 As DataSet
        Conexion.Cargar_QCombo(CboTipo, "Select id, concat(id, ' -',Descripcion) from tbl_tipdoc")
        DS2 = New DataSet
        DS2 = CargaDS("select id_cliente,id_tipdoc,Nombre,Direccion,RUC, replace(id_ubigeo,' ','') id_ubigeo, email, telefonos from tbl_clientes where ruc='" & SqlTxt(TxtRuc.Text) & "' and RUC not in(select id from tbl_mesas)")
        ' With exactly one match, id_cliente is kept in TxtRuc.Tag for the UPDATE in
        ' CmdSave_Click; otherwise the Tag is cleared, and the form acts as a new customer.
        ' Filling TxtUbigeo raises the ubigeo lookup.
        If DS2.Tables(0).Rows.Count = 1 Then
            CboTipo.SelectedValue = DS2.Tables(0).Rows(0).Item("id_tipdoc")
            TxtRuc.Tag = DS2.Tables(0).Rows(0).Item("id_cliente")
            TxtNom.Text = DS2.Tables(0).Rows(0).Item("Nombre").ToString
            txtDir.Text = DS2.Tables(0).Rows(0).Item("Direccion").ToString
            TxtUbigeo.Text = DS2.Tables(0).Rows(0).Item("id_ubigeo").ToString
            TxtEmail.Text = DS2.Tables(0).Rows(0).Item("email").ToString
            TxtTelf.Text = DS2.Tables(0).Rows(0).Item("telefonos").ToString
        Else
            TxtRuc.Tag = ""
            TxtNom.Text = ""
            txtDir.Text = ""
            TxtUbigeo.Text = ""
            TxtEmail.Text = ""
            TxtTelf.Text = ""
        End If
        DS2.Dispose()

        ' The untrimmed length overrides the type loaded from the database: 11 characters selects
        ' type 6 (RUC) and 8 selects type 1 (DNI).
        Select Case Len(TxtRuc.Text)
            Case 11
                CboTipo.SelectedValue = 6
            Case 8
                CboTipo.SelectedValue = 1
        End Select

        ' Carga el consentimiento de WhatsApp del cliente (si la columna existe).
        CargarConsentimiento()
    End Sub

    ' --- Consentimiento de envio de avisos por WhatsApp -------------------------
    ' Checkbox agregado por codigo para no tocar el Designer del formulario.
    Private chkWA As System.Windows.Forms.CheckBox
    Private lblWAFecha As System.Windows.Forms.Label
    ''' <summary>
    ''' Holds the consent value as last loaded, so GuardarConsentimientoSiCambio writes only when
    ''' the user changed the checkbox.
    ''' </summary>
    Private _waCargado As Boolean = False

    Private Sub ClienteAdd_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' When consent storage is not available, the controls are never created, and chkWA
            ' stays Nothing, so every consent method exits early.
            If Not AvisoWhatsApp.ConsentimientoDisponible() Then Exit Sub
            chkWA = New System.Windows.Forms.CheckBox() With {
                .Name = "chkAceptaWhatsApp",
                .Text = "Acepta recibir avisos por WhatsApp (el cliente lo autorizó)",
                .Location = New System.Drawing.Point(199, 440),
                .AutoSize = True,
                .Font = New System.Drawing.Font("Segoe UI", 9.5F, System.Drawing.FontStyle.Bold),
                .ForeColor = System.Drawing.Color.FromArgb(18, 110, 60)
            }
            lblWAFecha = New System.Windows.Forms.Label() With {
                .Name = "lblAceptaWhatsAppFecha",
                .Location = New System.Drawing.Point(220, 466),
                .AutoSize = True,
                .Font = New System.Drawing.Font("Segoe UI", 8.0!),
                .ForeColor = System.Drawing.Color.DimGray
            }
            Me.Controls.Add(chkWA)
            Me.Controls.Add(lblWAFecha)
            CargarConsentimiento()
        Catch ex As Exception
            ' The inner Try means a failure while logging cannot stop the form from loading.
            Try : EventLogHelper.LogError("ClienteAdd.Load.Consentimiento", ex, "") : Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Loads the checkbox and its detail label for the trimmed document number. An empty number
    ''' leaves the box unchecked and the label blank, and any error leaves the previous state as it
    ''' was.
    ''' </summary>
    Private Sub CargarConsentimiento()
        If chkWA Is Nothing Then Exit Sub
        Try
            Dim doc As String = TxtRuc.Text.Trim()
            Dim acepta As Boolean = doc.Length > 0 AndAlso AvisoWhatsApp.ObtenerConsentimiento(doc) = AvisoWhatsApp.EstadoConsentimiento.Acepta
            chkWA.Checked = acepta
            _waCargado = acepta
            lblWAFecha.Text = If(doc.Length > 0, AvisoWhatsApp.DetalleConsentimiento(doc), "")
        Catch
            ' best-effort
        End Try
    End Sub

    Private Sub GuardarConsentimientoSiCambio()
        If chkWA Is Nothing Then Exit Sub
        If chkWA.Checked = _waCargado Then Exit Sub
        ' Saves the consent under the trimmed document number and the logged-in user, and shows a
        ' warning if that fails; the customer record itself is already saved by this point.
        If Not AvisoWhatsApp.GuardarConsentimiento(TxtRuc.Text.Trim(), chkWA.Checked, BDTools._usuarioLogueado) Then
            MessageBox.Show(Me, "No se pudo registrar el consentimiento de WhatsApp del cliente.",
                            "Cliente", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub ClienteAdd_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Sets the document type from the trimmed length on every keystroke: "20123456789" gives 6,
    ''' "12345678" gives 1, and any other length gives 0. It then reloads the customer.
    ''' </summary>
    Private Sub TxtRuc_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtRuc.TextChanged
        Select Case TxtRuc.Text.Trim().Length
            Case 11
                CboTipo.SelectedValue = 6
            Case 8
                CboTipo.SelectedValue = 1
            Case Else
                CboTipo.SelectedValue = 0
        End Select
        Call LoadCliente()
    End Sub

    ''' <summary>
    ''' Gives only a warning when leaving the combo; CmdSave_Click repeats the same RUC check and
    ''' blocks saving on it.
    ''' </summary>
    Private Sub CboTipo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboTipo.LostFocus
        If CboTipo.SelectedValue = 6 Then
            If Not Conexion.ValidationRUC(TxtRuc.Text) Then
                MessageBox.Show(Main, "El RUC no es valido", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Escapes a value for use inside single-quoted SQL literals by doubling backslashes and single
    ''' quotes, so "O'Brien\" becomes "O''Brien\\". Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function SqlTxt(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub CmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        If CboTipo.SelectedValue = 6 Then
            If Not Conexion.ValidationRUC(TxtRuc.Text) Then
                MessageBox.Show(Main, "El RUC no es valido", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' Checks run in order and stop at the first failure. A numeric document equal to 0, such
        ' as "0" or "000", is the catch-all customer and cannot be edited.
        If TxtRuc.Text.Trim().Length = 0 Then
            MessageBox.Show(Main, "Hay un error en el ruc", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf IsNumeric(TxtRuc.Text) AndAlso TxtRuc.Text = 0 Then
            MessageBox.Show(Main, "No se puede modificar el cliente varios", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf TxtNom.Text.Trim().Length = 0 Then
            MessageBox.Show(Main, "Hay un error en el nombre del cliente", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf TxtUbigeo.Text.Trim().Length = 0 Then
            MessageBox.Show(Main, "Hay un error en el ubigeo/distrito", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf LblDistrito.BackColor <> Color.Yellow Then
            MessageBox.Show(Main, "Hay un error en el ubigeo/distrito", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If TxtEmail.Text.Trim().Length > 0 Then
            If BDTools.IsValidEmail(TxtEmail.Text) = False Then
                MessageBox.Show(Main, "Hay un error en el en el email", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' Whether to insert or update depends on whether the RUC already exists, not on whether
        ' LoadCliente found the customer.
        If Not Conexion.VerificarRegistro("select id_tipdoc from tbl_clientes where RUC='" & SqlTxt(TxtRuc.Text) & "'") Then
            ' New customers get payment condition 989 when the document starts with "ND" and 1
            ' otherwise. They also get the active master price list and proveedor 0.
            Dim exitoIns = BDTools.UpdateRegistrosS("insert into tbl_clientes ( id_tipdoc,Nombre,Direccion,RUC, id_ubigeo, email,Telefonos,id_condpago,id_listaprecios,proveedor) values('" & SqlTxt(Convert.ToString(CboTipo.SelectedValue)) & "','" & SqlTxt(TxtNom.Text.ToUpper.Trim()) & "','" & SqlTxt(txtDir.Text.ToUpper()) & "','" & SqlTxt(TxtRuc.Text) & "','" & SqlTxt(TxtUbigeo.Text) & "','" & SqlTxt(TxtEmail.Text) & "','" & SqlTxt(TxtTelf.Text) & "','" & IIf(Strings.Left(TxtRuc.Text, 2) = "ND", 989, 1) & "',(SELECT ID FROM tbl_listapreciosh WHERE ESTADO=1 And ID_MASTER=1),0)")
            If Not exitoIns Then
                MessageBox.Show(Main, "No se pudo guardar el cliente. Revise los datos e intente de nuevo.", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Keeps the generated id in TxtRuc.Tag, as LoadCliente does for existing customers.
            TxtRuc.Tag = Conexion.BuscarDato("SELECT LAST_INSERT_ID();", 0)
        Else
            ' Val turns an empty or non-numeric Tag into 0, which is rejected here, so an update
            ' always targets a known id_cliente.
            Dim idCliente As Long = CLng(Val(Convert.ToString(TxtRuc.Tag)))
            If idCliente <= 0 Then
                MessageBox.Show(Main, "No se pudo identificar al cliente para actualizarlo. Cierre y vuelva a abrir el formulario.", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim exitoUpd = BDTools.UpdateRegistrosS("UPDATE tbl_clientes SET id_tipdoc='" & SqlTxt(Convert.ToString(CboTipo.SelectedValue)) & "',ruc='" & SqlTxt(TxtRuc.Text) & "',nombre='" & SqlTxt(TxtNom.Text.ToUpper.Trim()) & "',direccion='" & SqlTxt(txtDir.Text.ToUpper()) & "',id_ubigeo='" & SqlTxt(TxtUbigeo.Text) & "', email='" & SqlTxt(TxtEmail.Text) & "', telefonos='" & SqlTxt(TxtTelf.Text) & "' where id_cliente=" & idCliente)
            If Not exitoUpd Then
                MessageBox.Show(Main, "No se pudo guardar el cliente. Revise los datos e intente de nuevo.", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' Avisos por WhatsApp: persistir el consentimiento del cliente (si cambio).
        GuardarConsentimientoSiCambio()

        ' Clearing before assigning makes the caller's TextChanged fire even when the document
        ' number has not changed, so DocumentoEmis reloads the customer just saved.
        If Me.Tag = "Form" Then
            DocumentoEmis.TxtRuc.Text = ""
            DocumentoEmis.TxtRuc.Text = TxtRuc.Text
            DocumentoEmis.FLPOrdenes.Controls.Clear()
        End If
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Looks up a RUC (11 digits) or DNI (8 digits) through RucApiClient and fills the name, and
    ''' for a RUC also the address and ubigeo when they are returned.
    ''' </summary>
    Private Sub btnVerifica_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVerifica.Click
        Dim numDoc As String = TxtRuc.Text.Trim()

        If numDoc.Length <> 11 AndAlso numDoc.Length <> 8 Then
            MessageBox.Show(Me, "Para verificar, ingrese un RUC (11 dígitos) o un DNI (8 dígitos).",
                            "Verificar cliente", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim prevCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        btnVerifica.Enabled = False
        Try
            If numDoc.Length = 11 Then
                ' ---- RUC ----
                Dim r As RucApiClient.RucInfo = Task.Run(Function() RucApiClient.ConsultarAsync(numDoc)).GetAwaiter().GetResult()
                If r IsNot Nothing AndAlso r.Exitoso Then
                    TxtNom.Text = r.RazonSocial
                    If Not String.IsNullOrWhiteSpace(r.DireccionFiscal) Then txtDir.Text = r.DireccionFiscal
                    ' Setting the ubigeo raises TxtUbigeo_TextChanged, which checks the code and
                    ' colours the location labels.
                    If Not String.IsNullOrWhiteSpace(r.Ubigeo) Then TxtUbigeo.Text = r.Ubigeo.Trim()
                    CboTipo.SelectedValue = "6"
                Else
                    MessageBox.Show(Me, "No se pudo verificar el RUC." & vbCrLf & If(r Is Nothing, "", r.MensajeError),
                                    "Verificar cliente", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                ' ---- DNI ----
                Dim d As RucApiClient.DniInfo = Task.Run(Function() RucApiClient.ConsultarDniAsync(numDoc)).GetAwaiter().GetResult()
                If d IsNot Nothing AndAlso d.Exitoso Then
                    TxtNom.Text = d.NombreCompleto
                    CboTipo.SelectedValue = "1"
                Else
                    MessageBox.Show(Me, "No se pudo verificar el DNI." & vbCrLf & If(d Is Nothing, "", d.MensajeError),
                                    "Verificar cliente", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Error al verificar el cliente: " & ex.Message,
                            "Verificar cliente", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success, failure or exception, so the button is enabled again and the cursor
            ' is restored.
            btnVerifica.Enabled = True
            Me.Cursor = prevCursor
        End Try
    End Sub
End Class
