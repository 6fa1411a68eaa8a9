' Lists the stored signing certificates in a grid, uploads a new .p12/.pfx, and lets the user
' activate or delete one. The constructor builds the controls, and the form's Load event triggers
' Cargar. Each action ends by calling Cargar again, so the grid is rebuilt from the table after
' every change. Each grid item's Tag carries the row id, which IdSeleccionado reads back for
' activate and delete. Both upload and activate set estado=0 on every row before setting estado=1
' on one row. An uploaded file is checked by opening it with its password, then stored encrypted
' through CertCrypto.
Imports System.Security.Cryptography.X509Certificates
Imports MySql.Data.MySqlClient

''' <summary>
''' Centro de certificados digitales: lista los que hay en el almacén (BD,
''' tbl_certificados_digitales), permite subir uno nuevo (cifrado),
''' activarlo o eliminarlo. El ACTIVO es el que todas las apps usan para firmar.
''' </summary>
Partial Public Class CertificadosDigitales

    ''' <summary>
    ''' Builds the whole layout in code: the grid on top, an info label, and four buttons on a row
    ''' at y=382. Filling the grid waits for the Load event.
    ''' </summary>
    Public Sub New()
        Text = "Certificados digitales"
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Size = New System.Drawing.Size(820, 460)
        MinimumSize = New System.Drawing.Size(640, 360)
        Font = New System.Drawing.Font("Segoe UI", 9.0!)

        lv.View = System.Windows.Forms.View.Details
        lv.FullRowSelect = True
        lv.GridLines = True
        lv.MultiSelect = False
        lv.HideSelection = False
        lv.Location = New System.Drawing.Point(12, 12)
        lv.Size = New System.Drawing.Size(784, 330)
        ' The grid is anchored on all four sides, so it grows with the form, while the label and
        ' buttons are anchored to Bottom and stay under it.
        lv.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or
                    System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        ' The column order must match the order of the SubItems.Add calls in Cargar: name, state,
        ' expiry, days left, thumbprint, upload date.
        lv.Columns.Add("Nombre", 180)
        lv.Columns.Add("Estado", 80)
        lv.Columns.Add("Vence", 110)
        lv.Columns.Add("Días", 70)
        lv.Columns.Add("Huella", 220)
        lv.Columns.Add("Cargado", 120)
        Controls.Add(lv)

        lblInfo.Location = New System.Drawing.Point(12, 348)
        lblInfo.Size = New System.Drawing.Size(784, 20)
        lblInfo.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or
                         System.Windows.Forms.AnchorStyles.Right
        lblInfo.ForeColor = System.Drawing.Color.DimGray
        lblInfo.Text = "El certificado ACTIVO es el que usan todas las apps. Se guarda cifrado en la BD."
        Controls.Add(lblInfo)

        ' The x positions assume ConfigBoton's widths: "Subir certificado…" has more than 14
        ' characters, so it gets 150 px (12+150=162, before Activar at 172).
        ConfigBoton(btnSubir, "Subir certificado…", 12)
        ConfigBoton(btnActivar, "Activar", 172)
        ConfigBoton(btnEliminar, "Eliminar", 282)
        ConfigBoton(btnCerrar, "Cerrar", 696)
        btnCerrar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right

        AddHandler btnSubir.Click, AddressOf OnSubir
        AddHandler btnActivar.Click, AddressOf OnActivar
        AddHandler btnEliminar.Click, AddressOf OnEliminar
        ' Cargar runs on Load rather than in the constructor, so the first query happens when the
        ' form is shown.
        AddHandler btnCerrar.Click, Sub() Me.Close()
        AddHandler Load, Sub() Cargar()
    End Sub

    ''' <summary>
    ''' Places a button on the bottom row at the given x. It is 150 px wide when its text is longer
    ''' than 14 characters, otherwise 100 px, and it is anchored bottom-left so it follows resizing.
    ''' </summary>
    Private Sub ConfigBoton(ByVal b As System.Windows.Forms.Button, ByVal texto As String, ByVal x As Integer)
        b.Text = texto
        b.Location = New System.Drawing.Point(x, 382)
        b.Size = New System.Drawing.Size(If(texto.Length > 14, 150, 100), 30)
        b.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Controls.Add(b)
    End Sub

    ''' <summary>RUC del emisor (la BD es por empresa).</summary>
    Private Function RucEmpresa() As String
        ' Takes column 0 of the first tbl_empresa row through Conexion.BuscarDato. Any exception
        ' becomes "". OnSubir then stores that "" as ruc_empresa and skips the CERT_VENCE write.
        Try
            Return Conexion.BuscarDato("SELECT id FROM tbl_empresa LIMIT 1", 0)
        Catch
            Return ""
        End Try
    End Function

    Private Sub Cargar()
        ' The grid is cleared first, so every early exit below leaves it empty.
        lv.Items.Clear()
        Try
            ' Counts the table in the current schema. The count comes back as a string, so only
            ' the exact text "1" counts as present. Otherwise the label shows the message and
            ' nothing is listed.
            Dim hay As String = Conexion.BuscarDato(
                "SELECT COUNT(*) FROM information_schema.TABLES " &
                "WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_certificados_digitales'", 0)
            If hay <> "1" Then
                lblInfo.Text = "Falta aplicar el corrector de certificados (tbl_certificados_digitales). Actualiza el esquema."
                Exit Sub
            End If
            ' Sorting by estado DESC puts the active row (estado=1) first, followed by the other
            ' rows from newest to oldest id.
            Dim ds = BDTools.CargaDS(
                "SELECT id, nombre, estado, fecha_vencimiento, huella, fecha_carga " &
                "FROM tbl_certificados_digitales ORDER BY estado DESC, id DESC")
            ' An empty table leaves the grid empty without any message.
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
            For Each d As DataRow In ds.Tables(0).Rows
                Dim it As New ListViewItem(Convert.ToString(d("nombre")))
                ' The id is stored as an Integer so that IdSeleccionado can convert it straight
                ' back.
                it.Tag = Convert.ToInt32(d("id"))
                Dim activo As Boolean = Convert.ToInt32(d("estado")) = 1
                it.SubItems.Add(If(activo, "ACTIVO", "histórico"))
                Dim vence As String = ""
                Dim dias As String = ""
                If Not IsDBNull(d("fecha_vencimiento")) Then
                    Dim fv As Date = Convert.ToDateTime(d("fecha_vencimiento"))
                    vence = fv.ToString("dd/MM/yyyy")
                    ' Whole days between the two dates. For example, an expiry 10 days ahead gives
                    ' 10 and orange, yesterday gives -1 and red, and 16 or more days gives green.
                    ' Only the active row is coloured. Rows with a null expiry show blank Vence
                    ' and Días.
                    Dim nd As Integer = CInt((fv.Date - Date.Today).TotalDays)
                    dias = nd.ToString()
                    If activo Then _
                        it.ForeColor = If(nd < 0, Drawing.Color.Red,
                                       If(nd <= 15, Drawing.Color.DarkOrange, Drawing.Color.ForestGreen))
                End If
                it.SubItems.Add(vence)
                it.SubItems.Add(dias)
                it.SubItems.Add(Convert.ToString(d("huella")))
                ' A null upload date shows as blank instead of throwing.
                it.SubItems.Add(If(IsDBNull(d("fecha_carga")), "",
                                   Convert.ToDateTime(d("fecha_carga")).ToString("dd/MM/yyyy HH:mm")))
                lv.Items.Add(it)
            Next
        Catch ex As Exception
            ' Items are added as the loop runs, so an error partway through leaves the rows read
            ' so far visible behind the message.
            MessageBox.Show("Error al listar: " & ex.Message, "Certificados", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Sube un .p12/.pfx al almacén y lo ACTIVA (los demás quedan histórico).</summary>
    Private Sub OnSubir(ByVal sender As Object, ByVal e As EventArgs)
        ' Steps: pick the file, ask for its password, open it to validate and read its data,
        ' encrypt, write inside a transaction, record the expiry in the extensions table, then
        ' refresh the grid.
        Dim ruta As String
        Using dlg As New OpenFileDialog()
            dlg.Title = "Seleccione el certificado (.p12 / .pfx)"
            dlg.Filter = "Certificado (*.p12;*.pfx)|*.p12;*.pfx|Todos|*.*"
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ruta = dlg.FileName
        End Using

        Dim clave As String = InputBox("Clave del certificado (.p12):", "Clave del certificado", "")
        If clave Is Nothing Then Exit Sub

        ' 1) validar abriendo con la clave (también obtiene vencimiento y huella)
        Dim bytes() As Byte
        Dim fechaVence As Date
        Dim fechaEmite As Date
        Dim huella As String
        Dim titular As String
        Try
            bytes = System.IO.File.ReadAllBytes(ruta)
            ' Opening the file with the password is the validation step. A wrong password or an
            ' unreadable file throws into the Catch, and nothing is stored. The object is disposed
            ' as soon as its dates, thumbprint and subject have been read.
            Using c2 As New X509Certificate2(bytes, clave,
                    X509KeyStorageFlags.MachineKeySet Or X509KeyStorageFlags.Exportable)
                fechaVence = c2.NotAfter
                fechaEmite = c2.NotBefore
                huella = c2.Thumbprint
                titular = c2.Subject
            End Using
        Catch ex As Exception
            MessageBox.Show("No se pudo abrir el certificado (¿clave incorrecta o archivo inválido?)." & vbCrLf & vbCrLf &
                            ex.Message, "Certificado inválido", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' The display name is Declaraciones.CertName when it is not blank; otherwise it is the
        ' file name, e.g. "firma.p12".
        Dim nombre As String = If(String.IsNullOrWhiteSpace(Declaraciones.CertName),
                                  System.IO.Path.GetFileName(ruta), Declaraciones.CertName)
        Try
            ' 2) cifrar y guardar en el almacén (la clave del certificado también va cifrada)
            Dim certCifrado() As Byte = CertCrypto.Cifrar(bytes)
            Dim claveCifrada() As Byte = CertCrypto.CifrarTexto(clave)
            ' The shared connection is opened only when it exists and is not already open, because
            ' BeginTransaction needs an open connection.
            If BDTools.cnMySQL IsNot Nothing AndAlso BDTools.cnMySQL.State <> ConnectionState.Open Then _
                BDTools.cnMySQL.Open()
            ' The RUC is read before the transaction starts, through Conexion rather than the
            ' transaction's connection.
            Dim rucCarga As String = RucEmpresa()
            Using tx As MySqlTransaction = BDTools.cnMySQL.BeginTransaction()
            ' desactivar los demás
            Using cmdOff As New MySqlCommand("UPDATE tbl_certificados_digitales SET estado=0", BDTools.cnMySQL, tx)
                cmdOff.ExecuteNonQuery()
            End Using
            Using cmd As New MySqlCommand(
                "INSERT INTO tbl_certificados_digitales (ruc_empresa,nombre,contenido,clave_cifrada," &
                "fecha_emision,fecha_vencimiento,huella,estado,usuario_carga) " &
                "VALUES (@ruc,@nom,@cont,@clave,@fe,@fv,@h,1,@u)", BDTools.cnMySQL, tx)
                cmd.Parameters.AddWithValue("@ruc", rucCarga)
                cmd.Parameters.AddWithValue("@nom", nombre)
                cmd.Parameters.Add("@cont", MySqlDbType.LongBlob).Value = certCifrado
                cmd.Parameters.Add("@clave", CType(753, MySqlDbType)).Value = claveCifrada
                ' Only the date part of the validity period is stored; the time of day is dropped.
                cmd.Parameters.AddWithValue("@fe", fechaEmite.Date)
                cmd.Parameters.AddWithValue("@fv", fechaVence.Date)
                ' A null thumbprint or null logged-in user is stored as "".
                cmd.Parameters.AddWithValue("@h", If(huella, ""))
                cmd.Parameters.AddWithValue("@u", If(BDTools._usuarioLogueado, ""))
                cmd.ExecuteNonQuery()
            End Using
            tx.Commit()
            End Using
            ' también deja la fecha de vencimiento en extensiones
            Try
                ' This block has its own empty Catch, so a failed CERT_VENCE write neither undoes
                ' the committed upload nor hides the success message. The upsert keyed on the RUC
                ' overwrites Contenido with the newest expiry, formatted as yyyy-MM-dd HH:mm:ss.
                Dim ruc As String = RucEmpresa()
                If Not String.IsNullOrWhiteSpace(ruc) Then _
                    BDTools.UpdateRegistrosS("INSERT INTO tbl_extensiones_empresa (id,Extension,Contenido) " &
                        "VALUES ('" & ruc.Replace("'", "''") & "','CERT_VENCE','" & fechaVence.ToString("yyyy-MM-dd HH:mm:ss") & "') " &
                        "ON DUPLICATE KEY UPDATE Contenido=VALUES(Contenido)")
            Catch
            End Try
            MessageBox.Show("Certificado cargado y activado." & vbCrLf &
                            "Vence: " & fechaVence.ToString("dd/MM/yyyy") & vbCrLf & titular,
                            "Certificados", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Cargar()
        Catch ex As Exception
            MessageBox.Show("No se pudo guardar: " & ex.Message, "Certificados", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing is selected; both callers treat 0 as "do nothing".
    ''' </summary>
    Private Function IdSeleccionado() As Integer
        If lv.SelectedItems.Count = 0 Then Return 0
        Return Convert.ToInt32(lv.SelectedItems(0).Tag)
    End Function

    Private Sub OnActivar(ByVal sender As Object, ByVal e As EventArgs)
        Dim id As Integer = IdSeleccionado()
        If id = 0 Then Exit Sub
        Try
            ' Applies the same clear-then-set rule as the upload, as two separate statements on
            ' the selected id.
            BDTools.UpdateRegistrosS("UPDATE tbl_certificados_digitales SET estado=0")
            BDTools.UpdateRegistrosS("UPDATE tbl_certificados_digitales SET estado=1 WHERE id=" & id)
            Cargar()
        Catch ex As Exception
            MessageBox.Show("No se pudo activar: " & ex.Message, "Certificados", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OnEliminar(ByVal sender As Object, ByVal e As EventArgs)
        Dim id As Integer = IdSeleccionado()
        If id = 0 Then Exit Sub
        ' Deleting the ACTIVE row leaves no row with estado=1 until another one is activated or
        ' uploaded.
        If MessageBox.Show("¿Eliminar este certificado del almacén?", "Certificados",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Try
            BDTools.UpdateRegistrosS("DELETE FROM tbl_certificados_digitales WHERE id=" & id)
            Cargar()
        Catch ex As Exception
            MessageBox.Show("No se pudo eliminar: " & ex.Message, "Certificados", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
