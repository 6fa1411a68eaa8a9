Imports System.IO

''' <summary>
''' Garantiza que el certificado de firma digital este disponible en disco antes de
''' firmar. Se rehidrata desde la fuente en orden: tabla cifrada en BD →
''' ruta de disco antigua → carpeta origen compartida. Declaraciones.Certificados es la
''' ruta canonica usada por toda la logica de firma.
''' </summary>
Public Module CertificadoFirma

    ''' <summary>
    ''' Devuelve True si el certificado esta (o queda) disponible en disco en la ruta que
    ''' se usara para firmar.
    ''' </summary>
    Public Function AsegurarCertificadoLocal() As Boolean
        Try
            ' 1) Tabla cifrada en BD.
            If MaterializarDesdeBD() Then Return True

            ' 2) Si ya esta, nada que hacer.
            If Not String.IsNullOrWhiteSpace(Declaraciones.Certificados) AndAlso
               File.Exists(Declaraciones.Certificados) Then Return True

            ' 3) Ruta de disco antigua.
            If MaterializarDesdeRutaAntigua() Then Return True

            ' 4) Recuperacion: carpeta origen compartida.
            If MaterializarDesdeCarpeta() Then Return True

        Catch ex As Exception
            ' After logging, control falls through to the final disk check.
            Try : EventLogHelper.LogError("CertificadoFirma.AsegurarCertificadoLocal", ex, Nothing) : Catch : End Try
        End Try

        ' The result reflects the disk state only, whichever step got it there.
        Return Not String.IsNullOrWhiteSpace(Declaraciones.Certificados) AndAlso File.Exists(Declaraciones.Certificados)
    End Function

    ''' <summary>
    ''' Extrae el certificado cifrado de la BD a la carpeta local y deja Declaraciones
    ''' apuntando a el.
    ''' </summary>
    Private Function MaterializarDesdeBD() As Boolean
        Try
            ' La tabla solo existe en BDs ya migradas.
            Dim existe As String = Conexion.BuscarDato(
                "SELECT COUNT(*) FROM information_schema.TABLES WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_certificados_digitales'", 0)
            ' The count arrives as text and must be exactly "1".
            If existe <> "1" Then Return False

            ' The newest active row (estado=1, highest id) is used.
            Dim ds = BDTools.CargaDS("SELECT nombre, contenido, clave_cifrada FROM tbl_certificados_digitales WHERE estado=1 ORDER BY id DESC LIMIT 1")
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Return False

            Dim dr As DataRow = ds.Tables(0).Rows(0)
            If IsDBNull(dr("contenido")) Then Return False

            Dim bytes() As Byte = CertCrypto.Descifrar(CType(dr("contenido"), Byte()))
            ' A decryption that yields nothing leaves the disk and Declaraciones untouched.
            If bytes Is Nothing OrElse bytes.Length = 0 Then Return False

            Dim nombre As String = Convert.ToString(dr("nombre")).Trim()
            ' A blank name falls back to the current CertName, then to "certificado.p12".
            If nombre.Length = 0 Then nombre = If(String.IsNullOrWhiteSpace(Declaraciones.CertName), "certificado.p12", Declaraciones.CertName)

            Dim dirLocal As String = My.Application.Info.DirectoryPath & "\certificado\"
            If Not Directory.Exists(dirLocal) Then Directory.CreateDirectory(dirLocal)
            Dim rutaLocal As String = dirLocal & nombre

            ' The file is overwritten each time. Declaraciones.Certificados then points inside the
            ' application folder.
            File.WriteAllBytes(rutaLocal, bytes)
            Declaraciones.Certificados = rutaLocal
            Declaraciones.CertName = nombre

            ' La clave sale de la tabla.
            If Not IsDBNull(dr("clave_cifrada")) Then
                Dim clave As String = CertCrypto.DescifrarTexto(CType(dr("clave_cifrada"), Byte()))
                ' The stored password is replaced only when decryption gives non-empty text;
                ' otherwise the existing one stays.
                If Not String.IsNullOrEmpty(clave) Then Declaraciones.CertPassword = clave
            End If

            Return File.Exists(Declaraciones.Certificados)
        Catch ex As Exception
            Try : EventLogHelper.LogError("CertificadoFirma.MaterializarDesdeBD", ex, Nothing) : Catch : End Try
            Return False
        End Try
    End Function

    Private Function MaterializarDesdeRutaAntigua() As Boolean
        Try
            ' The disk-based steps need both the target path and the certificate name to be set
            ' already.
            If String.IsNullOrWhiteSpace(Declaraciones.Certificados) OrElse
               String.IsNullOrWhiteSpace(Declaraciones.CertName) Then Return False

            ' Ya esta: nada que hacer.
            If File.Exists(Declaraciones.Certificados) Then Return True

            ' Ruta de disco antigua (ApplicationData\Nano Invoice\certificado\<nombre>).
            Dim appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            If String.IsNullOrWhiteSpace(appData) Then Return False
            ' The legacy file is looked up by CertName, not by the target file name.
            Dim origen As String = Path.Combine(appData, "Nano Invoice", "certificado", Declaraciones.CertName)
            If Not File.Exists(origen) Then Return False

            ' Asegurar carpeta destino y copiar a la ruta canonica de firma.
            Dim carpetaDestino As String = Path.GetDirectoryName(Declaraciones.Certificados)
            If Not String.IsNullOrEmpty(carpetaDestino) AndAlso Not Directory.Exists(carpetaDestino) Then
                Directory.CreateDirectory(carpetaDestino)
            End If
            File.Copy(origen, Declaraciones.Certificados, True)

            Return File.Exists(Declaraciones.Certificados)
        Catch ex As Exception
            Try : EventLogHelper.LogError("CertificadoFirma.MaterializarDesdeRutaAntigua", ex, Nothing) : Catch : End Try
            Return False
        End Try
    End Function

    Private Function MaterializarDesdeCarpeta() As Boolean
        Try
            If String.IsNullOrWhiteSpace(Declaraciones.Certificados) OrElse
               String.IsNullOrWhiteSpace(Declaraciones.CertName) Then Return False

            ' Ya esta: nada que hacer.
            If File.Exists(Declaraciones.Certificados) Then Return True

            ' Resolver idEmpresa desde la instalacion y leer su carpeta origen.
            Dim idEmpresa As String = ""
            ' The first tbl_empresa row supplies the id. A query error is treated as having no
            ' company.
            Try : idEmpresa = Conexion.BuscarDato("SELECT id FROM tbl_empresa LIMIT 1", 0) : Catch : End Try
            If String.IsNullOrWhiteSpace(idEmpresa) Then Return False

            Dim carpetaOrigen As String = ""
            Try : carpetaOrigen = ExtensionesEmpresaRepository.GetValor(idEmpresa, "CERT_ORIGEN") : Catch : End Try
            If String.IsNullOrWhiteSpace(carpetaOrigen) Then Return False

            ' Surrounding spaces in the configured folder are ignored.
            Dim origen As String = Path.Combine(carpetaOrigen.Trim(), Declaraciones.CertName)
            If Not File.Exists(origen) Then Return False

            ' Asegurar carpeta destino y copiar a la ruta canonica de firma.
            Dim carpetaDestino As String = Path.GetDirectoryName(Declaraciones.Certificados)
            If Not String.IsNullOrEmpty(carpetaDestino) AndAlso Not Directory.Exists(carpetaDestino) Then
                Directory.CreateDirectory(carpetaDestino)
            End If
            File.Copy(origen, Declaraciones.Certificados, True)

            Return File.Exists(Declaraciones.Certificados)
        Catch ex As Exception
            Try : EventLogHelper.LogError("CertificadoFirma.MaterializarDesdeCarpeta", ex, Nothing) : Catch : End Try
            Return False
        End Try
    End Function

End Module
