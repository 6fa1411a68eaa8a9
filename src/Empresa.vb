' Edits the company record kept in tbl_empresa through a single form. On load it sets up the
' ubigeo search, makes sure the petty-cash option column exists, adds that option's checkbox in
' code, and then Cargar copies the first table row into the controls. On save, Validar runs first.
' The row's existence by id then chooses between Insertar and Actualizar, which both fill their
' shared parameters from AgregarParametros. Both finish by copying the logo to
' sociedades.tbl_logos. _logoBytes carries the logo between loading, browsing and saving.
' _avisoLogo lets a logo-sync warning replace the success message.
Imports System
Imports System.IO
Imports MySql.Data.MySqlClient
Public Class Empresa
    ' Bytes actuales del logo. Se conserva al cargar para no borrar el logo
    ' cuando el usuario solo quiere actualizar los datos.
    Private _logoBytes() As Byte = Nothing
    ' Opción de captura de efectivo a caja chica al cerrar caja.
    Private _chkCapturaCC As CheckBox
    ' Indica que el guardado dejó un aviso de sincronización del logo en la barra de estado.
    Private _avisoLogo As Boolean = False

    ''' <summary>
    ''' The checkbox must be created and added before Cargar runs, because Cargar writes
    ''' _chkCapturaCC.Checked and would fail on a Nothing field. Autocomplete and column setup
    ''' errors are reported or logged, and loading still continues.
    ''' </summary>
    Private Sub Empresa_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' Configurar autocomplete para búsqueda de ubigeo
        Try
            AutoCompleteModule.ConfigurarAutoComplete(TxtUbigeo, LblUbigeoDesc, "vw_ubigeo", "Distrito",
                New String() {"Id", "Distrito", "Provincia", "Region"}, Nothing, Me, Nothing, 1, False, False)
        Catch ex As Exception
            MessageBox.Show("Error al configurar autocomplete: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Garantizar que la columna de la opción de caja chica exista.
        Try
            ' A failure here is only logged. Cargar still works without the column because it
            ' checks Columns.Contains before reading it.
            CajaChicaOrigen.AsegurarColumnaConfig()
        Catch ex As Exception
            EventLogHelper.LogError("Empresa: no se pudo asegurar la columna de captura a caja chica", ex, Nothing)
        End Try

        ' Control de la opción de caja chica (creado por código).
        _chkCapturaCC = New CheckBox() With {
            .AutoSize = True,
            .Location = New Point(300, 6),
            .Text = "Capturar efectivo a caja chica al cerrar caja",
            .UseVisualStyleBackColor = True
        }
        TabPage5.Controls.Add(_chkCapturaCC)

        Cargar()
    End Sub

    ''' <summary>
    ''' Only the first row of tbl_empresa is used. On an empty table it returns early, so the
    ''' controls stay blank and TxtRuc stays enabled for typing a new id.
    ''' </summary>
    Private Sub Cargar()
        Using DS As DataSet = CargaDS("SELECT * FROM tbl_empresa")
            If DS.Tables(0).Rows.Count = 0 Then Return
            Dim dr As DataRow = DS.Tables(0).Rows(0)
            TxtRuc.Text = dr.Item("id").ToString
            Txtrs.Text = dr.Item("Nombre").ToString
            TxtDir.Text = dr("Direccion").ToString
            txtDir2.Text = dr("Dir2").ToString
            TxtNomcom.Text = dr("NomComercial").ToString
            TxtContacto.Text = dr("Contacto").ToString
            TxtTelefonos.Text = dr("Telefonos").ToString
            ' Flag columns are stored as integers: 1 checks the box and any other value leaves it
            ' unchecked.
            ChkAgradece.Checked = CInt(dr("Agradecer")) = 1
            TxtAgradecimiento.Text = dr("Agradecimiento").ToString
            ChkCondicionar.Checked = CInt(dr("Condicionar")) = 1
            TxtCondiciones.Text = dr("Condiciones").ToString
            ChkSugiere.Checked = CInt(dr("Sugerir")) = 1
            TxtSugerencias.Text = dr("Sugerencias").ToString
            chklp.Checked = CInt(dr("Restaurante")) = 1
            Chkanticipo.Checked = CInt(dr("Anticipos")) = 1
            Chksynck.Checked = CInt(dr("Sincronizar")) = 1
            ChkValidaSet.Checked = CInt(dr("ValidaSet")) = 1
            chkValidapre.Checked = CInt(dr("ValidaPre")) = 1
            ChkElectronica.Checked = CInt(dr("Electronica")) = 1
            chkscan.Checked = CInt(dr("scaner")) = 1
            chkDespachos.Checked = CInt(dr("despachos")) = 1
            chkEstado.Checked = CInt(dr("Estado")) = 1
            chkTactil.Checked = CInt(dr("tactil")) = 1
            chkTempo.Checked = CInt(dr("tempo")) = 1
            ' The stored value must fall within the NumericUpDown's Minimum and Maximum, or the
            ' assignment throws.
            NudFactorCup.Value = CDec(dr("FactorCup"))
            ' AndAlso short-circuits, so a missing column or a NULL gives an unchecked box without
            ' attempting the CInt conversion.
            _chkCapturaCC.Checked = DS.Tables(0).Columns.Contains("CapturaEfectivoCC") AndAlso Not IsDBNull(dr("CapturaEfectivoCC")) AndAlso CInt(dr("CapturaEfectivoCC")) = 1
            TxtNumDir.Text = dr("NumDir").ToString
            TxtEmail.Text = dr("Email").ToString
            ' Cargar logo desde BLOB.
            Try
                If Not IsDBNull(dr("Logo")) Then
                    ' The original blob is kept so that an unchanged logo is saved back as the
                    ' same bytes, not re-encoded from the picture box by LogoActualBytes.
                    _logoBytes = DirectCast(dr("Logo"), Byte())
                    pic_foto.Image = Bytes_Imagen(_logoBytes)
                Else
                    _logoBytes = Nothing
                    pic_foto.Image = Nothing
                End If
            Catch
                ' If the blob can't be read or decoded, both are cleared. On the next save @Logo
                ' then goes as NULL, and Actualizar's IFNULL keeps the stored blob.
                _logoBytes = Nothing
                pic_foto.Image = Nothing
            End Try

            ' The id is the row key. Locking it after a successful load keeps Actualizar pointed
            ' at the same row.
            TxtRuc.Enabled = False

            ' Cargar código de ubigeo, ponerlo en el txtbox
            Dim codpost As String = ""
            ' Read inside Try so that a missing codpost column leaves an empty code rather than
            ' aborting the load.
            Try
                codpost = dr("codpost").ToString
            Catch
            End Try

            ' Colocar el ID y la descripción en el campo de búsqueda.
            EstablecerTextoSilencioso(TxtUbigeo, codpost, codpost)

            ' The description is looked up only when there is a code. The label ends up in the
            ' form "Distrito, Provincia, Region".
            If codpost.Length > 0 Then
                Dim descripcionUbigeo As String = ""
                Try
                    ' Runs on the shared cnMySQL connection. ExecuteScalar returns Nothing when no
                    ' row matches, and any query error is swallowed, so in both cases the label is
                    ' set to an empty string.
                    Using cmdUbigeo As New MySqlCommand("SELECT CONCAT(Distrito, ', ', Provincia, ', ', Region) FROM vw_ubigeo WHERE Id=@id", cnMySQL)
                        cmdUbigeo.Parameters.AddWithValue("@id", codpost)
                        Dim resultado As Object = cmdUbigeo.ExecuteScalar()
                        If resultado IsNot Nothing Then
                            descripcionUbigeo = resultado.ToString
                        End If
                    End Using
                Catch
                End Try

                ' Cargar label del ubigeo
                LblUbigeoDesc.Text = descripcionUbigeo
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Checks the RUC, then the razón social, then the address, and stops at the first one that is
    ''' empty or whitespace. It focuses that field and shows the warning in the main window's status
    ''' label.
    ''' </summary>
    Private Function Validar() As Boolean
        If String.IsNullOrWhiteSpace(TxtRuc.Text) Then
            TxtRuc.Focus()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El RUC / ID de empresa es obligatorio.", MessageBoxEffects.MessageType.Warning)
            Return False
        ElseIf String.IsNullOrWhiteSpace(Txtrs.Text) Then
            Txtrs.Focus()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La razón social es obligatoria.", MessageBoxEffects.MessageType.Warning)
            Return False
        ElseIf String.IsNullOrWhiteSpace(TxtDir.Text) Then
            TxtDir.Focus()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La dirección es obligatoria.", MessageBoxEffects.MessageType.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Saves the form and shows the outcome in the main status label.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If Not Validar() Then Return

        ' Disabled for the duration of the save so a second click can't start an overlapping save.
        ' Finally re-enables it on every path.
        btnSave.Enabled = False
        Try
            Dim existe As Boolean
            Using cmdExiste As New MySqlCommand("SELECT id FROM tbl_empresa WHERE id=@id", cnMySQL)
                cmdExiste.Parameters.AddWithValue("@id", TxtRuc.Text.Trim)
                ' ExecuteScalar returns Nothing when no row has this id, which sends the save to
                ' Insertar.
                existe = cmdExiste.ExecuteScalar() IsNot Nothing
            End Using
            ' Reset before each save. SincronizarLogoSociedades sets it when the logo copy fails,
            ' and then the success message is skipped so its warning stays visible.
            _avisoLogo = False
            If existe Then
                Actualizar()
            Else
                Insertar()
            End If
            If Not _avisoLogo Then MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Información guardada correctamente.", MessageBoxEffects.MessageType.Success)
        Catch ex As Exception
            ' Insert and update errors reach here. Logo-sync errors do not, because
            ' SincronizarLogoSociedades catches them itself.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
        Finally
            btnSave.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a new row from the shared parameters plus the upper-cased id, then syncs the logo
    ''' under that same id.
    ''' </summary>
    Private Sub Insertar()
        Dim sql As String = "INSERT INTO tbl_empresa
               (id, Nombre, Direccion, Dir2, NomComercial, Contacto, Telefonos, Logo,
                Restaurante, Agradecer, Agradecimiento, Condicionar, Condiciones,
                Sugerir, Sugerencias, Anticipos, Sincronizar, ValidaSet, ValidaPre,
                Electronica, scaner, despachos, codpost,
                NumDir, Email, Estado, tactil, tempo, FactorCup, CapturaEfectivoCC)
             VALUES
               (@id, @Nombre, @Direccion, @Dir2, @NomComercial, @Contacto, @Telefonos, @Logo,
                @Restaurante, @Agradecer, @Agradecimiento, @Condicionar, @Condiciones,
                @Sugerir, @Sugerencias, @Anticipos, @Sincronizar, @ValidaSet, @ValidaPre,
                @Electronica, @scaner, @despachos, @codpost,
                @NumDir, @Email, @Estado, @tactil, @tempo, @FactorCup, @CapturaEfectivoCC)"

        Using cmd As New MySqlCommand(sql, cnMySQL)
            AgregarParametros(cmd)
            cmd.Parameters.AddWithValue("@id", TxtRuc.Text.Trim.ToUpper)
            cmd.ExecuteNonQuery()
        End Using

        SincronizarLogoSociedades(TxtRuc.Text.Trim.ToUpper)
    End Sub

    Private Sub Actualizar()
        Dim sql As String = "UPDATE tbl_empresa SET
               Nombre=@Nombre, Direccion=@Direccion, Dir2=@Dir2, NomComercial=@NomComercial,
               Contacto=@Contacto, Telefonos=@Telefonos, Logo=IFNULL(@Logo, Logo),
               Restaurante=@Restaurante, Agradecer=@Agradecer, Agradecimiento=@Agradecimiento,
               Condicionar=@Condicionar, Condiciones=@Condiciones, Sugerir=@Sugerir,
               Sugerencias=@Sugerencias, Anticipos=@Anticipos, Sincronizar=@Sincronizar,
               ValidaSet=@ValidaSet, ValidaPre=@ValidaPre, Electronica=@Electronica,
               scaner=@scaner, despachos=@despachos, codpost=@codpost,
               NumDir=@NumDir, Email=@Email, Estado=@Estado,
               tactil=@tactil, tempo=@tempo, FactorCup=@FactorCup,
               CapturaEfectivoCC=@CapturaEfectivoCC
             WHERE id=@id"

        Using cmd As New MySqlCommand(sql, cnMySQL)
            AgregarParametros(cmd)
            cmd.Parameters.AddWithValue("@id", TxtRuc.Text.Trim.ToUpper)
            cmd.ExecuteNonQuery()
        End Using

        SincronizarLogoSociedades(TxtRuc.Text.Trim.ToUpper)
    End Sub

    ''' <summary>
    ''' Upserts the current logo into sociedades.tbl_logos under the company id, then deletes the
    ''' cached files empsel_&lt;ruc&gt;.png and logo&lt;ruc&gt;.png in the application's Logos
    ''' folder. When there is no logo it returns before either step.
    ''' </summary>
    Private Sub SincronizarLogoSociedades(ruc As String)
        Try
            Dim logoBytes As Byte() = LogoActualBytes()
            If logoBytes Is Nothing OrElse logoBytes.Length = 0 Then Return

            Dim sql As String = "INSERT INTO sociedades.tbl_logos (id, logo) " &
                                "VALUES (@id, @logo) " &
                                "ON DUPLICATE KEY UPDATE logo = VALUES(logo)"
            Using cmd As New MySqlCommand(sql, cnMySQL)
                cmd.Parameters.AddWithValue("@id", ruc)
                cmd.Parameters.AddWithValue("@logo", logoBytes)
                cmd.ExecuteNonQuery()
            End Using

            ' Limpiar caches para que otras pantallas recarguen el logo nuevo desde BD.
            Try
                Dim logoDir As String = Path.Combine(My.Application.Info.DirectoryPath, "Logos")
                Dim archivos As String() = {
                    Path.Combine(logoDir, "empsel_" & ruc & ".png"),
                    Path.Combine(logoDir, "logo" & ruc & ".png")
                }
                For Each archivo As String In archivos
                    If File.Exists(archivo) Then File.Delete(archivo)
                Next
            Catch
            End Try
        Catch ex As Exception
            EventLogHelper.LogError("Empresa.SincronizarLogoSociedades", ex, $"ruc={ruc}")
            _avisoLogo = True
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Logo guardado localmente, pero no se pudo sincronizar a sociedades.tbl_logos: " & ex.Message, MessageBoxEffects.MessageType.Warning)
        End Try
    End Sub

    Private Sub AgregarParametros(cmd As MySqlCommand)
        cmd.Parameters.AddWithValue("@Nombre", Txtrs.Text.Trim.ToUpper)
        cmd.Parameters.AddWithValue("@Direccion", TxtDir.Text.Trim.ToUpper)
        cmd.Parameters.AddWithValue("@Dir2", txtDir2.Text.Trim.ToUpper)
        cmd.Parameters.AddWithValue("@NomComercial", TxtNomcom.Text.Trim.ToUpper)
        cmd.Parameters.AddWithValue("@Contacto", TxtContacto.Text.Trim)
        cmd.Parameters.AddWithValue("@Telefonos", TxtTelefonos.Text.Trim)
        Dim logoBytes() As Byte = LogoActualBytes()
        ' The DirectCast to Object gives both branches of If a common type, because DBNull and
        ' Byte() have no common type of their own.
        cmd.Parameters.AddWithValue("@Logo", If(logoBytes Is Nothing, DBNull.Value, DirectCast(logoBytes, Object)))
        cmd.Parameters.AddWithValue("@Restaurante", If(chklp.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@Agradecer", If(ChkAgradece.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@Agradecimiento", TxtAgradecimiento.Text.Trim)
        cmd.Parameters.AddWithValue("@Condicionar", If(ChkCondicionar.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@Condiciones", TxtCondiciones.Text.Trim)
        cmd.Parameters.AddWithValue("@Sugerir", If(ChkSugiere.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@Sugerencias", TxtSugerencias.Text.Trim)
        cmd.Parameters.AddWithValue("@Anticipos", If(Chkanticipo.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@Sincronizar", If(Chksynck.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@ValidaSet", If(ChkValidaSet.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@ValidaPre", If(chkValidapre.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@Electronica", If(ChkElectronica.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@scaner", If(chkscan.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@despachos", If(chkDespachos.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@codpost", TxtUbigeo.Text.Trim)
        cmd.Parameters.AddWithValue("@NumDir", TxtNumDir.Text.Trim)
        cmd.Parameters.AddWithValue("@Email", TxtEmail.Text.Trim)
        cmd.Parameters.AddWithValue("@Estado", If(chkEstado.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@tactil", If(chkTactil.Checked, 1, 0))
        cmd.Parameters.AddWithValue("@tempo", If(chkTempo.Checked, 1, 0))
        ' CInt rounds the decimal to the nearest integer, with halves going to the even number.
        ' For example, 2.5 is sent as 2 and 3.5 as 4.
        cmd.Parameters.AddWithValue("@FactorCup", CInt(NudFactorCup.Value))
        ' Sends 0 if the checkbox was never created.
        cmd.Parameters.AddWithValue("@CapturaEfectivoCC", If(_chkCapturaCC IsNot Nothing AndAlso _chkCapturaCC.Checked, 1, 0))
    End Sub

    ''' <summary>
    ''' Loads a logo from a chosen file. The preview and _logoBytes change only after the bytes
    ''' decode to an image, so a bad file leaves the current logo untouched. The file's own bytes
    ''' are stored as they are, without re-encoding.
    ''' </summary>
    Private Sub CmdExaminar_Click(sender As Object, e As EventArgs) Handles CmdExaminar.Click
        Using ofd As New OpenFileDialog()
            ofd.CheckFileExists = True
            ofd.ShowReadOnly = False
            ofd.Filter = "Imágenes|*.bmp;*.gif;*.jpg;*.jpeg;*.png"
            If ofd.ShowDialog() <> DialogResult.OK Then Return

            Try
                Dim bytes As Byte() = IO.File.ReadAllBytes(ofd.FileName)
                Dim img As Image = Bytes_Imagen(bytes)
                If img Is Nothing Then
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo leer la imagen seleccionada. Use un BMP, PNG, JPG o GIF valido.", MessageBoxEffects.MessageType.Warning)
                    Return
                End If

                pic_foto.Image = img
                _logoBytes = bytes
            Catch ex As Exception
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo cargar la imagen: " & ex.Message, MessageBoxEffects.MessageType.Warning)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Returns the bytes to save. Bytes kept from loading or browsing come first, then the
    ''' displayed image encoded by Imagen_Bytes, and otherwise Nothing. An empty array counts as no
    ''' stored bytes.
    ''' </summary>
    Private Function LogoActualBytes() As Byte()
        If _logoBytes IsNot Nothing AndAlso _logoBytes.Length > 0 Then Return _logoBytes
        If pic_foto IsNot Nothing AndAlso pic_foto.Image IsNot Nothing Then
            Return Imagen_Bytes(pic_foto.Image)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Disposes the form as soon as it is closed.
    ''' </summary>
    Private Sub Empresa_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Opens frmExtensionesEmpresa for the current company, passing the trimmed, upper-cased RUC
    ''' and the trimmed razón social.
    ''' </summary>
    Private Sub btnExtensiones_Click(sender As Object, e As EventArgs) Handles btnExtensiones.Click
        Try
            Dim ruc As String = TxtRuc.Text.Trim.ToUpper()
            ' Stops with a warning when no RUC has been loaded or typed yet.
            If String.IsNullOrWhiteSpace(ruc) Then
                MessageBox.Show("Cargue o seleccione una empresa primero.", "Aviso",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            frmExtensionesEmpresa.Abrir(ruc, Txtrs.Text.Trim())
        Catch ex As Exception
            ' Shows the stack trace along with the message.
            MessageBox.Show("Error al abrir extensiones: " & ex.Message & vbCrLf & ex.StackTrace,
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
