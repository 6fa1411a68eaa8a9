' Edits one customer or supplier record keyed by its fiscal ID in TxtRuc. Each change of that ID
' runs TipDocumento and then Cargar, which refills the combos through Preload, loads the row from
' tbl_clientes and then loads the vendor, the branch addresses and the credit limit. CmdSave_Click
' validates, inserts or updates the client row, and rewrites the two fixed address rows, the
' credit limit and the vendor link. btnVerifica_Click fills the name, address and ubigeo from
' RucApiClient, then scrapes annex establishments for 11-character IDs. Grid addresses are saved
' row by row on Enter, and their ubigeo is picked through the shared Buscar dialog.
Imports MySql.Data.MySqlClient

Public Class Cliente

    Private Sub Cliente_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The form is disposed as soon as it closes, so it cannot be shown again.
        Dispose()
    End Sub

    ' Sanitiza un texto para el documento UBL:
    ' sin entidades XML (<, >, &, ', "), sin tabs ni caracteres de control.
    Private Shared Function SanitizarParaSunat(texto As String) As String
        ' Null, empty and whitespace-only input all give an empty string, so callers can pass raw
        ' text box contents without checking them first.
        If String.IsNullOrWhiteSpace(texto) Then Return String.Empty

        Dim s As String = texto

        ' Reemplazos legibles primero:
        s = s.Replace("'", " ")             ' Apóstrofo -> espacio
        ' Worked example: "  A & B <Co>  " becomes "  A Y B Co  " after these replacements, then "
        ' A Y B Co " after spaces are collapsed, and finally "A Y B Co" after Trim.
        s = s.Replace("&", "Y")             ' Ampersand -> Y
        s = s.Replace("<", "")
        s = s.Replace(">", "")
        s = s.Replace("""", "")
        ' Tab is 0x09 and falls inside the control range removed below, so it must become a space
        ' here or adjacent words would be joined.
        s = s.Replace(vbTab, " ")

        ' Eliminar cualquier carácter de control (0x00-0x1F, 0x7F)
        s = System.Text.RegularExpressions.Regex.Replace(s, "[\x00-\x1F\x7F]", "")

        ' Colapsar espacios múltiples a uno solo
        s = System.Text.RegularExpressions.Regex.Replace(s, " {2,}", " ")

        ' The trim runs last because the removals above can leave spaces at either end.
        Return s.Trim()
    End Function

    ''' <summary>
    ''' Only the name and the ubigeo are required; a blank payment condition is defaulted instead of
    ''' rejected.
    ''' </summary>
    Private Function Validar() As Boolean
        Dim Respuesta As Boolean = True

        If TxtDato1.Text.Trim.Length = 0 Then
            TxtDato1.Focus()
            Respuesta = False
            ' Exit Function returns the function's default value, False, so the caller sees a
            ' failed validation and focus stays on the empty field.
            Exit Function
        End If

        If DtCondPago.Text.Trim.Length = 0 Then
            ' The value 1 is assigned to the combo rather than checked, so the save goes ahead
            ' with that condition.
            DtCondPago.SelectedValue = 1
        End If

        If TxtUbigeo.Text.Trim.Length = 0 Then
            TxtUbigeo.Focus()
            Respuesta = False
            Exit Function
        End If

        Return Respuesta
    End Function

    ''' <summary>
    ''' Carga los datos de un cliente por su RUC y selecciona el tipo de documento correspondiente
    ''' </summary>
    ''' <param name="Ruc">Numero Id del cliente</param>
    Public Sub Cargar(Ruc As String)
        Dim ds As New DataSet

        ' A row is used only when exactly one client matches; otherwise the RUC box is left
        ' editable for a new entry.
        ds = CargaDS("select * from tbl_clientes where Ruc='" & MySqlHelper.EscapeString(Ruc) & "'")
        If ds.Tables(0).Rows.Count = 1 Then
            ' The combos are loaded before TxtRuc is disabled below, because Preload refills them
            ' only while TxtRuc is enabled.
            Preload()

            ' Fields are read by column position, so these indexes must follow the column order of
            ' tbl_clientes; column 1 is not shown on the form.
            DtTipDoc.SelectedValue = CInt(ds.Tables(0).Rows(0).Item(0))  'cargando Tipo Documento
            TxtDato1.Text = ds.Tables(0).Rows(0).Item(2).ToString           'cargando Cliente
            TxtNomCom.Text = ds.Tables(0).Rows(0).Item(3).ToString          'cargando Nombre Comercial
            TxtRuc.Enabled = False                                          'desabilitando campo Ruc para evitar modificarlo 
            TxtDato2.Text = ds.Tables(0).Rows(0).Item(4).ToString           'cargando Direccion
            TxtRuc.Text = ds.Tables(0).Rows(0).Item(5).ToString             'cargando Ruc
            TxtEan.Text = ds.Tables(0).Rows(0).Item(6).ToString             'cargando EDI
            TxtDato3.Text = ds.Tables(0).Rows(0).Item(7).ToString           'cargando Contacto
            TxtDato4.Text = ds.Tables(0).Rows(0).Item(8).ToString           'cargando Telefonos
            DtCondPago.SelectedValue = ds.Tables(0).Rows(0).Item(9)   'cargando Condicion de Pago
            dtlistaprec.SelectedValue = ds.Tables(0).Rows(0).Item(10)       'cargando Lista de precios Cliente
            dtlistaprep.SelectedValue = ds.Tables(0).Rows(0).Item(11)       'cargando Lista de precios Proveedor
            chkcliente.Checked = ds.Tables(0).Rows(0).Item(12).ToString     'cargando cliente
            chkproveedor.Checked = ds.Tables(0).Rows(0).Item(13).ToString   'cargando proveedor
            TxtUbigeo.Text = ds.Tables(0).Rows(0).Item(14).ToString         'cargando ubigeo
            ChkEstado.Checked = ds.Tables(0).Rows(0).Item(15)               'cargando estado
            TxtMail.Text = ds.Tables(0).Rows(0).Item(16).ToString           'cargando E-mail
            chkres.Checked = ds.Tables(0).Rows(0).Item(17)                  'cargando resumir
            chkdistribuidor.Checked = ds.Tables(0).Rows(0).Item(18)         'Cargando distribuidor
            TxtContact1.Text = ds.Tables(0).Rows(0).Item(19).ToString       'cargando Contacto 1
            TxtEmail1.Text = ds.Tables(0).Rows(0).Item(20).ToString         'cargando E-mail 1
            TxtContact2.Text = ds.Tables(0).Rows(0).Item(21).ToString       'cargando Contacto 2
            TxtEmail2.Text = ds.Tables(0).Rows(0).Item(22).ToString         'cargando E-mail 2
            ' The vendor link lives in tbl_cliven, a separate table, and is read with the RUC now
            ' in the text box.
            dtVendedor.SelectedValue = BuscarDato("select id_vendedor from tbl_cliven where ruc='" & MySqlHelper.EscapeString(TxtRuc.Text) & "'", 0)
            ' Branch addresses are loaded after TxtRuc.Text has been set, since LoadSucursales
            ' filters on it.
            LoadSucursales()

            Dim dsLimCredit As New DataSet
            dsLimCredit = CargaDS(String.Format("select * from tbl_cliente_limit_credit where id_cliente='{0}'", MySqlHelper.EscapeString(TxtRuc.Text)))

            If dsLimCredit.Tables(0).Rows.Count = 1 Then
                ' The amount is shown with grouping and two decimals, so 1234.5 appears as
                ' 1,234.50 with the current culture's separators.
                TxtLimite.Text = Format(CDbl(dsLimCredit.Tables(0).Rows(0).Item(1)), "#,#0.00")
            Else
                ' With no limit row, or more than one, the box shows zero, which CmdSave_Click
                ' later treats as no limit.
                TxtLimite.Text = 0.0
            End If

        Else
            TxtRuc.Enabled = True
        End If

        ds.Dispose()

    End Sub

    Private Sub LoadSucursales()

        Dim ds As New DataSet
        ' Each column is aliased so the nine values can be added in order to the grid's nine
        ' columns below.
        ds = CargaDS(String.Format("SELECT id_direccion, Tipo, Direccion, id_ubigeo Ubigeo, Distrito, provincia, Region, id_Zona, Zona FROM vw_cliedirecciones_zona WHERE id_cliente='{0}'", MySqlHelper.EscapeString(TxtRuc.Text)))

        If ds.Tables(0).Rows.Count > 0 Then

            ' The grid is cleared only when the query returns rows, so a client with no stored
            ' addresses leaves the grid's current rows in place.
            dtanexo.Rows.Clear()

            For Each row As DataRow In ds.Tables(0).Rows
                dtanexo.Rows.Add(row.Item(0), row.Item(1), row.Item(2), row.Item(3), row.Item(4), row.Item(5), row.Item(6), row.Item(7), row.Item(8))
            Next

        End If

        ds.Dispose()

    End Sub

    Private Sub Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

    Private Sub Cliente_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The toolbar takes the colour of the active dock pane; with no active pane it keeps its
        ' own colour.
        toolbar.BackColor = If(Main.DockPanel.ActivePane?.BackColor, toolbar.BackColor)
        Preload()
    End Sub

    ''' <summary>
    ''' Carga los combos del cuaderno de cliente
    ''' </summary>
    Public Sub Preload()
        ' Combos are refilled only while the RUC is still editable, so a loaded client keeps the
        ' selections that Cargar set.
        If TxtRuc.Enabled = True Then
            Cargar_Combo(DtCondPago, "Select id, Descripcion from tbl_condpago where estado=1")
            Cargar_Combo(DtTipDoc, "Select id, concat(id, ' -',Descripcion) from tbl_tipdoc")
            Cargar_Combo(dtlistaprec, "Select id, Descripcion from tbl_listapreciosh where estado=1 ORDER BY id")
            Cargar_Combo(dtlistaprep, "Select id, Descripcion from tbl_listapreciosh where estado=1 ORDER BY id")
            Cargar_Combo(dtlistaprep, "Select id, Descripcion from tbl_listapreciosh where estado=1 ORDER BY id")
            Cargar_Combo(dtVendedor, "Select id, Nombres from tbl_vendedores where estado=1 ORDER BY id")
        End If
    End Sub

    Private Sub TxtUbigeo_GotFocus(sender As Object, e As EventArgs) Handles TxtUbigeo.GotFocus
        RecControl = TxtUbigeo
    End Sub

    Private Sub TxtUbigeo_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtUbigeo.KeyDown

        If e.KeyCode = Keys.Enter Then
            Buscar.Tag = "Ubigeoc"
            LastControl = TxtUbigeo
            ' Tag and LastControl are set before ShowDialog, because this modal call does not
            ' return until the search form closes.
            Buscar.ShowDialog()

        End If

    End Sub

    Private Sub TxtUbigeo_TextChanged(sender As Object, e As EventArgs) Handles TxtUbigeo.TextChanged
        Dim ds As New DataSet

        ' Runs on every edit of the box, so the district, province, region and country labels
        ' change as the code is typed.
        ds = CargaDS("SELECT * FROM vw_ubigeo WHERE Id='" & MySqlHelper.EscapeString(TxtUbigeo.Text) & "'")

        ' Anything other than exactly one match clears all four labels, which also covers partial
        ' codes while typing.
        If ds.Tables(0).Rows.Count = 1 Then
            LblDistrito.Text = ds.Tables(0).Rows(0).Item("Distrito")
            Lblprovincia.Text = ds.Tables(0).Rows(0).Item("Provincia")
            LblRegion.Text = ds.Tables(0).Rows(0).Item("Region")
            lblPais.Text = ds.Tables(0).Rows(0).Item("Pais")
        Else
            LblDistrito.Text = ""
            Lblprovincia.Text = ""
            LblRegion.Text = ""
            lblPais.Text = ""
        End If

        ds.Dispose()

    End Sub


    Private Sub TxtRuc_TextChanged(sender As Object, e As EventArgs) Handles TxtRuc.TextChanged
        TipDocumento()
        ' Each edit of the RUC reloads the form; once a matching client is found, Cargar disables
        ' the RUC box.
        Cargar(TxtRuc.Text)
    End Sub

    ''' <summary>
    ''' Establece tipo de documento conforme a la cantidad de números del ID Fiscal:<br/>
    ''' 11 RUC, 8 DNI y otro OTRO
    ''' </summary>
    Public Sub TipDocumento()
        ' Worked example: "20123456789" has 11 characters and selects 6 (RUC), "12345678" has 8
        ' and selects 1 (DNI), and any other length selects 0. Spaces at either end are ignored.
        If TxtRuc.Text.Trim.Length = 11 Then
            DtTipDoc.SelectedValue = 6  'seleccionando tipo de documento: RUC
        Else
            If TxtRuc.Text.Trim.Length = 8 Then
                DtTipDoc.SelectedValue = 1  'seleccionando tipo de documento: DNI
            Else
                DtTipDoc.SelectedValue = 0  'seleccionando tipo de documento: OTRO
            End If
        End If
    End Sub

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        If Not Validar() Then
            MsgBox("Complete la información para continuar", vbCritical, "Prirorio Negocios")
            Exit Sub
        End If

        ' A record must be flagged as client, supplier or both before it is saved.
        If chkcliente.Checked = False And chkproveedor.Checked = False Then
            MsgBox("Indique si proveedor o cliente", vbCritical)
            Exit Sub
        End If

        ' The button is enabled again in the Finally block at the end of this method, so it is
        ' re-enabled even when an exception occurs.
        CmdSave.Enabled = False
        Try

        ' The existence check decides between insert and update, so a RUC already stored is never
        ' inserted twice from this form.
        If Not VerificarRegistro("select ruc from tbl_clientes where ruc ='" & MySqlHelper.EscapeString(TxtRuc.Text) & "'") Then
            'insert
            Dim sql As String = "insert into tbl_clientes (id_tipdoc,Ruc,Ean,Nombre,Comercial,Direccion,Contacto,Telefonos,id_condpago,id_listaprecios,id_listapreciop,Cliente,Proveedor,id_ubigeo,Estado,email,liquidar,distribuidor, contacto1,email1,contacto2,email2) " &
                "VALUES (@id_tipdoc,@Ruc,@Ean,@Nombre,@Comercial,@Direccion,@Contacto,@Telefonos,@id_condpago,@id_listaprecios,@id_listapreciop,@Cliente,@Proveedor,@id_ubigeo,@Estado,@email,@liquida,@distribuye,@contacto1,@email1,@contacto2,@email2)"
            Dim cmd As New MySqlCommand

            With cmd
                .CommandText = sql
                .Connection = cnMySQL
                .Parameters.AddWithValue("@id_tipdoc", DtTipDoc.SelectedValue)
                .Parameters.AddWithValue("@Ruc", TxtRuc.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@Ean", TxtEan.Text.Trim.ToUpper)
                ' Sanitización UBL (sin entidades XML ni caracteres de control)
                .Parameters.AddWithValue("@Nombre", SanitizarParaSunat(TxtDato1.Text.Trim.ToUpper))
                ' The name, trade name, address and contact pass through SanitizarParaSunat; the
                ' phones, e-mails and EAN are stored only trimmed and uppercased.
                .Parameters.AddWithValue("@Comercial", SanitizarParaSunat(TxtNomCom.Text.Trim.ToUpper))
                .Parameters.AddWithValue("@Direccion", SanitizarParaSunat(TxtDato2.Text.Trim.ToUpper))
                .Parameters.AddWithValue("@Contacto", SanitizarParaSunat(TxtDato3.Text.Trim.ToUpper))
                .Parameters.AddWithValue("@Telefonos", TxtDato4.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@id_condpago", DtCondPago.SelectedValue)
                .Parameters.AddWithValue("@id_listaprecios", dtlistaprec.SelectedValue)
                .Parameters.AddWithValue("@id_listapreciop", dtlistaprep.SelectedValue)
                .Parameters.AddWithValue("@Cliente", IIf(chkcliente.Checked, 1, 0))
                .Parameters.AddWithValue("@Proveedor", IIf(chkproveedor.Checked, 1, 0))
                ' The ubigeo is stored as typed; Validar has only checked that it is not blank.
                .Parameters.AddWithValue("@id_ubigeo", TxtUbigeo.Text)
                .Parameters.AddWithValue("@Estado", IIf(ChkEstado.Checked, 1, 0))
                .Parameters.AddWithValue("@email", TxtMail.Text)
                .Parameters.AddWithValue("@liquida", IIf(chkres.Checked, 1, 0))
                .Parameters.AddWithValue("@distribuye", IIf(chkdistribuidor.Checked, 1, 0))
                .Parameters.AddWithValue("@Contacto1", TxtContact1.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@Email1", TxtEmail1.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@Contacto2", TxtContact2.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@Email2", TxtEmail2.Text.Trim.ToUpper)
                .ExecuteNonQuery()
            End With
            cmd.Dispose()
        Else
            'update
            Dim sql As String = "update tbl_clientes set id_tipdoc=@id_tipdoc,Ruc=@Ruc,Ean=@Ean, Nombre=@Nombre, COmercial=@Comercial,Direccion=@Direccion,Contacto=@Contacto,Telefonos=@Telefonos,id_condpago=@id_condpago,id_listaprecios=@id_listaprecios,id_listapreciop=@id_listapreciop,Cliente=@Cliente,Proveedor=@Proveedor,id_ubigeo=@id_ubigeo,Estado=@Estado, email=@email, liquidar=@liquida, distribuidor=@distribuye,contacto1=@contacto1, email1=@email1, contacto2=@contacto2,email2=@email2 where ruc=@RucKey"

            Dim cmd As New MySqlCommand

            With cmd
                .CommandText = sql
                .Connection = cnMySQL
                .Parameters.AddWithValue("@id_tipdoc", DtTipDoc.SelectedValue)
                .Parameters.AddWithValue("@Ruc", TxtRuc.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@Ean", TxtEan.Text.Trim.ToUpper)
                ' Sanitización UBL (sin entidades XML ni caracteres de control)
                .Parameters.AddWithValue("@Nombre", SanitizarParaSunat(TxtDato1.Text.Trim.ToUpper))
                .Parameters.AddWithValue("@Comercial", SanitizarParaSunat(TxtNomCom.Text.Trim.ToUpper))
                .Parameters.AddWithValue("@Direccion", SanitizarParaSunat(TxtDato2.Text.Trim.ToUpper))
                .Parameters.AddWithValue("@Contacto", SanitizarParaSunat(TxtDato3.Text.Trim.ToUpper))
                .Parameters.AddWithValue("@Telefonos", TxtDato4.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@id_condpago", DtCondPago.SelectedValue)
                .Parameters.AddWithValue("@id_listaprecios", dtlistaprec.SelectedValue)
                .Parameters.AddWithValue("@id_listapreciop", dtlistaprep.SelectedValue)
                .Parameters.AddWithValue("@Cliente", IIf(chkcliente.Checked, 1, 0))
                .Parameters.AddWithValue("@Proveedor", IIf(chkproveedor.Checked, 1, 0))
                .Parameters.AddWithValue("@id_ubigeo", TxtUbigeo.Text)
                .Parameters.AddWithValue("@Estado", IIf(ChkEstado.Checked, 1, 0))
                .Parameters.AddWithValue("@email", TxtMail.Text)
                .Parameters.AddWithValue("@liquida", IIf(chkres.Checked, 1, 0))
                .Parameters.AddWithValue("@distribuye", IIf(chkdistribuidor.Checked, 1, 0))
                .Parameters.AddWithValue("@Contacto1", TxtContact1.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@Email1", TxtEmail1.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@Contacto2", TxtContact2.Text.Trim.ToUpper)
                .Parameters.AddWithValue("@Email2", TxtEmail2.Text.Trim.ToUpper)
                ' The WHERE key is the trimmed RUC without uppercasing, while the stored Ruc value
                ' is uppercased.
                .Parameters.AddWithValue("@RucKey", TxtRuc.Text.Trim)
                .ExecuteNonQuery()
            End With
            cmd.Dispose()
        End If

        ' Address id 0 is always rewritten as the fiscal address from the main address box, so
        ' editing that box also updates the fiscal row in the address table.
        UpdateRegistrosS(String.Format("REPLACE INTO tbl_cliedireciones (id_cliente,id_direccion,Tipo,Direccion,id_ubigeo) 
                            VALUES ('{0}', 0, 'Dir. Fiscal', '{1}', '{2}');", MySqlHelper.EscapeString(TxtRuc.Text), MySqlHelper.EscapeString(SanitizarParaSunat(TxtDato2.Text.ToUpper)), MySqlHelper.EscapeString(TxtUbigeo.Text)))

        ' Address id -1 is a fixed pickup row; GuardarFilaSiCompleta skips negative ids, so grid
        ' edits never overwrite it.
        UpdateRegistrosS(String.Format("REPLACE INTO tbl_cliedireciones (id_cliente,id_direccion,Tipo,Direccion,id_ubigeo) 
                            VALUES ('{0}', -1, 'Dir.Rcojo', 'RECOJO EN ALMACEN', ' ');", MySqlHelper.EscapeString(TxtRuc.Text)))

        'actualizar linea de crédito
        If Privilegiado Then
            ' Only privileged users change the limit. A blank or zero amount deletes the limit
            ' row, and a positive amount replaces it.
            If TxtLimite.Text.Trim.Length > 0 Then
                If CDbl(TxtLimite.Text) > 0.0 Then
                    ' The amount is written with the invariant culture so the SQL always gets a
                    ' dot as its decimal separator, for example 1500.5, in any regional setting.
                    UpdateRegistrosS(String.Format("REPLACE INTO tbl_cliente_limit_credit (id_cliente, Monto) VALUES ('{0}', {1});", MySqlHelper.EscapeString(TxtRuc.Text), CDbl(TxtLimite.Text).ToString(System.Globalization.CultureInfo.InvariantCulture)))
                Else
                    UpdateRegistrosS(String.Format("DELETE FROM tbl_cliente_limit_credit WHERE  id_cliente='{0}';", MySqlHelper.EscapeString(TxtRuc.Text)))
                End If
            Else
                UpdateRegistrosS(String.Format("DELETE FROM tbl_cliente_limit_credit WHERE  id_cliente='{0}';", MySqlHelper.EscapeString(TxtRuc.Text)))
            End If
        End If


        'grabando vendedor
        UpdateRegistrosC("INSERT INTO tbl_cliven (ruc, id_vendedor) VALUES ('" & MySqlHelper.EscapeString(TxtRuc.Text) & "', '" & dtVendedor.SelectedValue & "') ON DUPLICATE KEY UPDATE id_vendedor='" & dtVendedor.SelectedValue & "';")

        Finally
            ' Runs after any of the statements above, whether they succeed or throw.
            CmdSave.Enabled = True
        End Try

    End Sub

    Private Sub btnVerifica_Click(sender As Object, e As EventArgs) Handles btnVerifica.Click
        ' Verificar datos vía RucApiClient
        Dim numDoc As String = TxtRuc.Text.Trim()
        ' Only 11-character IDs (RUC) and 8-character IDs (DNI) are looked up; any other length
        ' skips straight to the scraping block, which also does nothing for them.
        If numDoc.Length = 11 OrElse numDoc.Length = 8 Then
            Dim cursorAnterior As Cursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor
            Try
                If numDoc.Length = 11 Then
                    ' === RUC: razón social + dirección fiscal + ubigeo ===
                    Dim info As RucApiClient.RucInfo = Task.Run(Function() RucApiClient.ConsultarAsync(numDoc)).GetAwaiter().GetResult()
                    If info IsNot Nothing AndAlso info.Exitoso Then
                        TxtDato1.Text = info.RazonSocial
                        ' Rellenar Dirección y Ubigeo si la consulta los devuelve
                        If Not String.IsNullOrWhiteSpace(info.DireccionFiscal) Then
                            TxtDato2.Text = info.DireccionFiscal
                        End If
                        If Not String.IsNullOrWhiteSpace(info.Ubigeo) Then
                            ' Setting the ubigeo text raises TxtUbigeo_TextChanged, which fills
                            ' the district, province, region and country labels.
                            TxtUbigeo.Text = info.Ubigeo.Trim()
                        End If
                        ' Tipo de documento = RUC
                        Try
                            ' Setting the combo also raises DtTipDoc_SelectedIndexChanged, which
                            ' reapplies the length rule in TipDocumento; errors from the
                            ' assignment are ignored.
                            DtTipDoc.SelectedValue = "6"
                        Catch
                        End Try
                    Else
                        ' When info is null, only the fixed text is shown, with no service
                        ' message.
                        MessageBox.Show(Me, "No se pudo verificar el RUC." & vbCrLf &
                                         If(info Is Nothing, "", info.MensajeError),
                                         "Verificar cliente", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Else
                    ' === DNI: solo nombre completo ===
                    Dim info As RucApiClient.DniInfo = Task.Run(Function() RucApiClient.ConsultarDniAsync(numDoc)).GetAwaiter().GetResult()
                    If info IsNot Nothing AndAlso info.Exitoso Then
                        TxtDato1.Text = info.NombreCompleto
                        ' Tipo de documento = DNI
                        Try
                            DtTipDoc.SelectedValue = "1"
                        Catch
                        End Try
                    Else
                        MessageBox.Show(Me, "No se pudo verificar el DNI." & vbCrLf &
                                         If(info Is Nothing, "", info.MensajeError),
                                         "Verificar cliente", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(Me, "Error al verificar el cliente: " & ex.Message,
                                 "Verificar cliente", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' The saved cursor is restored even when the lookup throws.
                Me.Cursor = cursorAnterior
            End Try
        End If

        '============================================================
        ' RUC (si el ID ingresado tiene 11 dígitos)
        '============================================================
        Dim scraper As New SunatScraper
        ' This block runs whatever the result of the lookup above; it tests the trimmed length but
        ' passes the untrimmed text on.
        Dim sNumeroId As String = TxtRuc.Text
        If sNumeroId.Trim.Length = 11 Then
            'efectuar scraping sunat si es RUC
            Dim razSoc As String = Declaraciones.ObtenerRazonSocial(sNumeroId)  'razon social del ruc

            Main.LblMensaje.Text = String.Format("Procesando direcciones de {0}", razSoc)
            ' DoEvents lets the status label repaint before the scraping call blocks the UI
            ' thread.
            My.Application.DoEvents()

            ' "Error" is the value that marks a failed name lookup; in that case no establishments
            ' are requested.
            If razSoc <> "Error" Then  'estado de respuesta
                Dim SunatResult As List(Of Dictionary(Of String, String)) = scraper.ObtenerEstablecimientosAnexos(sNumeroId, razSoc)
                Declaraciones.ProcesarEstablecimientos(sNumeroId, SunatResult)
            End If
        End If       'fin scraping sunat
    End Sub

    Private Sub DtTipDoc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtTipDoc.SelectedIndexChanged
        ' Any change of the combo calls TipDocumento, so a manual pick is replaced by the type
        ' that the RUC length dictates.
        TipDocumento()
    End Sub

    ''' <summary>
    ''' Solo permite ingresar numeros
    ''' </summary>
    Private Sub TxtLimite_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtLimite.KeyPress
        SoloNumeros(TxtLimite, sender, e)
    End Sub

    ''' <summary>
    ''' Saves one grid row as an address of the current client and then reloads the grid from the
    ''' database.
    ''' </summary>
    Private Sub GuardarFilaSiCompleta(rowIndex As Integer)
        Try
            ' Validar que el índice de la fila sea válido
            If rowIndex < 0 OrElse rowIndex >= dtanexo.Rows.Count Then Exit Sub

            Dim row As DataGridViewRow = dtanexo.Rows(rowIndex)
            ' The placeholder new row holds no data and is never saved.
            If row.IsNewRow Then Exit Sub

            ' Obtener valores de la fila
            Dim id_direccion As String = row.Cells("Id").Value?.ToString()?.Trim()
            Dim tipoDir As String = row.Cells("Tipo").Value?.ToString()?.Trim()
            Dim dirTexto As String = row.Cells("Direccion").Value?.ToString()?.Trim()
            Dim codUbigeo As String = row.Cells("Ubigeo").Value?.ToString()?.Trim()
            Dim id_cliente As String = TxtRuc.Text?.Trim()

            ' Las direcciones con id negativo no se actualizan
            If id_direccion < 0 Then Exit Sub

            'validar
            If String.IsNullOrWhiteSpace(id_cliente) OrElse
               String.IsNullOrWhiteSpace(id_direccion) OrElse
               String.IsNullOrWhiteSpace(tipoDir) OrElse
               String.IsNullOrWhiteSpace(dirTexto) OrElse
               String.IsNullOrWhiteSpace(codUbigeo) Then

                MessageBox.Show("Todos los campos deben contener información antes de guardar.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Validar si Ubigeo existe
            Dim ds As DataSet = CargaDS(String.Format("SELECT * FROM vw_ubigeo WHERE id = '{0}'", MySqlHelper.EscapeString(codUbigeo)))
            ' The row is written only when the ubigeo matches exactly one entry in vw_ubigeo.
            If ds.Tables(0).Rows.Count = 1 Then
                ' Ubigeo válido → realizar REPLACE
                Dim sqlStr As String = "REPLACE INTO tbl_cliedireciones (id_cliente, id_direccion, Tipo, Direccion, id_ubigeo) " &
                    String.Format("VALUES ('{0}', '{1}', '{2}', '{3}', '{4}');", MySqlHelper.EscapeString(id_cliente), MySqlHelper.EscapeString(id_direccion), MySqlHelper.EscapeString(SanitizarParaSunat(tipoDir)), MySqlHelper.EscapeString(SanitizarParaSunat(dirTexto)), MySqlHelper.EscapeString(codUbigeo))

                ' REPLACE keeps one row per address, so pressing Enter again on a saved row
                ' overwrites it rather than adding a copy.
                UpdateRegistrosS(sqlStr)
            Else
                ' Ubigeo no válido
                MessageBox.Show("El ubigeo seleccionado no existe.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            ds.Dispose()

            ' The reload runs even after a failed validation, replacing the grid with the stored
            ' rows.
            LoadSucursales()

        Catch ex As Exception
            MessageBox.Show("Error al actualizar la dirección: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub dtanexo_KeyDown(sender As Object, e As KeyEventArgs) Handles dtanexo.KeyDown
        If e.KeyCode = Keys.Enter AndAlso dtanexo.CurrentCell IsNot Nothing Then
            GuardarFilaSiCompleta(dtanexo.CurrentCell.RowIndex)
            ' Handled stops the grid from moving to the next row, so the current cell stays on the
            ' row that was just saved.
            e.Handled = True  ' Evitar salto por defecto
        End If
    End Sub

    Private Sub dtanexo_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dtanexo.MouseDoubleClick
        Try
            ' Obtener coordenadas de la celda clickeada
            Dim hit As DataGridView.HitTestInfo = dtanexo.HitTest(e.X, e.Y)

            ' Clicks on headers or empty space give negative indexes and are ignored.
            If hit.RowIndex < 0 OrElse hit.ColumnIndex < 0 Then Exit Sub
            If dtanexo.Rows(hit.RowIndex).IsNewRow Then Exit Sub

            ' Verificar columna clickeada
            If Not dtanexo.Columns(hit.ColumnIndex).HeaderText.Equals("Ubigeo", StringComparison.OrdinalIgnoreCase) Then Exit Sub

            ' Obtener datos de la fila
            Dim row As DataGridViewRow = dtanexo.Rows(hit.RowIndex)
            Dim id_cliente As String = If(TxtRuc.Text?.Trim(), String.Empty)
            Dim id_direccion As String = (If(row.Cells("Id").Value?.ToString(), String.Empty)).Trim()
            Dim tipoDir As String = (If(row.Cells("Tipo").Value?.ToString(), String.Empty)).Trim()
            Dim dirTexto As String = (If(row.Cells("Direccion").Value?.ToString(), String.Empty)).Trim()

            ' Validar campos requeridos
            If String.IsNullOrWhiteSpace(id_cliente) OrElse
           String.IsNullOrWhiteSpace(id_direccion) OrElse
           String.IsNullOrWhiteSpace(tipoDir) OrElse
           String.IsNullOrWhiteSpace(dirTexto) Then

                MessageBox.Show("Complete los campos requeridos antes de buscar el Ubigeo.", "Validación",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Enfocar el primer campo vacío
                Select Case True
                    Case String.IsNullOrWhiteSpace(id_cliente)
                        TxtRuc.Focus()
                    Case String.IsNullOrWhiteSpace(id_direccion)
                        dtanexo.CurrentCell = row.Cells("Id")
                    Case String.IsNullOrWhiteSpace(tipoDir)
                        dtanexo.CurrentCell = row.Cells("Tipo")
                    Case Else
                        dtanexo.CurrentCell = row.Cells("Direccion")
                End Select
                Exit Sub
            End If

            ' Configurar búsqueda
            Buscar.Tag = "Ubigeoc1"

            'opcion 1 cuando clickea Seleccionar en form buscar
            If Buscar.ShowDialog() = DialogResult.OK Then
                ' asigna valor antes de cerrar form buscar
                Dim idBuscado As String = LastControlContent

                Dim ds As New DataSet
                ' The value chosen in the search form, read from LastControlContent, is looked up
                ' again to get its full location data.
                ds = CargaDS(String.Format("Select * from vw_ubigeo where id='{0}'", idBuscado))
                ' The cells change only on exactly one match; the row stays unsaved until Enter
                ' runs GuardarFilaSiCompleta.
                If ds.Tables(0).Rows.Count = 1 Then
                    row.Cells("Ubigeo").Value = ds.Tables(0).Rows(0).Item("id")
                    row.Cells("Distrito").Value = ds.Tables(0).Rows(0).Item("Distrito")
                    row.Cells("Provincia").Value = ds.Tables(0).Rows(0).Item("Provincia")
                    row.Cells("Region").Value = ds.Tables(0).Rows(0).Item("Region")

                    ' The zone cells are cleared because the values loaded with the old ubigeo no
                    ' longer apply to the new one.
                    row.Cells("Id_Zona").Value = Nothing
                    row.Cells("Zona").Value = Nothing
                End If


            End If

        Catch ex As Exception
            ' Any failure in the hit test, the dialog or the lookup is reported here and leaves
            ' the row as it was.
            MessageBox.Show($"Error al procesar Ubigeo: {ex.Message}", "Error crítico",
                       MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Class
