' Signs an electronic document in UBL XML with an XML-DSig enveloped signature and packages the
' signed result as a zip. firmar loads the certificate and the XML, gets an RSA private key from
' CargarLlaveRSA, and computes the signature. It stores the digest and signature values in
' tbl_ventafirmas, appends the Signature element inside the first ExtensionContent node, and
' writes the document to ConstantesDE.Formatos.xmlSignedFilename. That file is then zipped next to
' it with retries, and the unsigned input is deleted. SignedXML is the parameterless entry point
' that takes every input from global settings, and an empty string is returned whenever the
' signing or packaging fails.
Imports UblLarsen.Ubl2
Imports System.IO.Directory
Imports System.IO
Imports Microsoft.VisualBasic.Devices
Imports System.Text
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports Microsoft.Web
Imports Microsoft.Web.Services3
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security
Imports Org.BouncyCastle.Pkcs
Namespace firmadoCE
''' <summary>
''' The AutoDual class interface and the ProgId let COM clients create this class by name and call
''' its public methods through both early and late binding.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
<System.Runtime.InteropServices.ProgId("firmadoCE.firmado")>
Public Class firmado

    ''' <summary>
    ''' Signs the document named by ConstantesDE.Formatos.DocumentoElectronico in RutaSunatInbox
    ''' with the globally configured certificate and password. It passes firmar's result straight
    ''' through: the zip path on success, an empty string on failure.
    ''' </summary>
    Public Function SignedXML() As String
        Dim cr As New firmado

        SignedXML = cr.firmar(ConstantesDE.Formatos.RutaSunatInbox, ConstantesDE.Formatos.DocumentoElectronico, Declaraciones.Certificados, Declaraciones.CertPassword)

    End Function

    ''' <summary>
    ''' Expects cArchivo to be a file name of at least four hyphen-separated parts ending in .xml.
    ''' The signed output always goes to ConstantesDE.Formatos.xmlSignedFilename, not back to the
    ''' input file.
    ''' </summary>
    Function firmar(cRutaArchivo As String, cArchivo As String, cCertificado As String, cClave As String) As String
        Try
            '-Archivo XML para ser firmado          
            Dim cFileXML As String = cRutaArchivo & cArchivo
            Dim certificadoX509 As New X509Certificate2


            ' The Base64 encode and decode pair hands the constructor the certificate file's bytes
            ' unchanged. The X509Certificate2 serves only as the public certificate placed in
            ' KeyInfo, while signing uses the key built by CargarLlaveRSA.
            certificadoX509 = New X509Certificate2(Convert.FromBase64String(Convert.ToBase64String(System.IO.File.ReadAllBytes(cCertificado))), cClave.ToString, X509KeyStorageFlags.MachineKeySet)


            Dim xmlD As New XmlDocument
            Dim xmlSigned As String


            '-Cargamos el documento XML

            Dim bArchivo As Byte() = System.Text.Encoding.Convert(System.Text.Encoding.UTF8, System.Text.Encoding.GetEncoding("UTF-8"), Convert.FromBase64String(Convert.ToBase64String(System.IO.File.ReadAllBytes(cFileXML))))

            '-Cargamos el documento XML
            Dim msXml As New MemoryStream(bArchivo)
            Dim rsaKey As RSA = Nothing
            Try
                ' Whitespace is kept so that the bytes later digested and written match the
                ' document as loaded. Letting the parser normalise whitespace would change what
                ' the enveloped signature covers.
                xmlD.PreserveWhitespace = True
                xmlD.Load(msXml)

                ' Only the first ExtensionContent element in the UBL CommonExtensionComponents-2
                ' namespace is used, and the Signature element is later appended as its child.
                Dim signNode = xmlD.GetElementsByTagName("ExtensionContent", "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2").Item(0)

                If signNode Is Nothing Then
                    Throw New InvalidOperationException("No se pudo encontrar el nodo ExtensionContent en el XML")
                End If

                Dim firmaXml As New System.Security.Cryptography.Xml.SignedXml(xmlD)
                rsaKey = CargarLlaveRSA(cCertificado, cClave)
                firmaXml.SigningKey = rsaKey

                '-Elemento de firma del Xml
                Dim Signature = firmaXml.Signature

                ' The enveloped transform removes the Signature element itself from the digested
                ' content. That allows the signature to be placed inside the very document it
                ' signs, as done after ComputeSignature.
                Dim env As New XmlDsigEnvelopedSignatureTransform()

                '-Objeto de referencia, donde se guardara el algoritmo, clave, transf., etc.
                Dim referencia As New Reference(String.Empty)

                '--Aplicamos la transformación de firmado envuelto.
                referencia.AddTransform(env)


                '---Ahora si, añadimos la referencia a nuestro documento
                Signature.SignedInfo.AddReference(referencia)

                ' KeyInfo carries the certificate and its subject name, so a verifier can read the
                ' signing certificate out of the signed XML itself.
                Dim infoLlave As New KeyInfo() 'o System.Security.Cryptography.Xml.KeyInfo
                Dim keyData As New KeyInfoX509Data(certificadoX509)

                '-Añadimos un nombre al key info:
                keyData.AddSubjectName(certificadoX509.Subject)

                '-Guardamos en el cuerpo de la firma la información de la llave:
                infoLlave.AddClause(keyData)
                Signature.KeyInfo = infoLlave

                '-Damos un identificador del cuerpo de la firma:
                Signature.Id = "RalraLio"

                '-Creamos la firma:
                firmaXml.ComputeSignature()

                ' Guardar el DigestValue en la base de datos antes de añadir la firma al XML
                If referencia.DigestValue IsNot Nothing Then
                    ' For example, "A-01-F001-123.xml" gives {"A","01","F001","123"}, stored as
                    ' tipdoc "01", terminal "001" (the last three characters) and sale "123". With
                    ' fewer than four parts the indexing throws, the outer Catch logs it and
                    ' firmar returns an empty string.
                    Dim Arr As String() = cArchivo.Replace(".xml", "").Split("-")

                    ' INSERT IGNORE makes MySQL skip a row whose key already exists, so signing
                    ' the same sale again keeps the first stored hash and signature.
                    BDTools.UpdateRegistrosS("INSERT ignore INTO tbl_ventafirmas (tipdoc, id_terminal, id_venta, Hash, Firma) " &
                        "VALUES ('" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Arr(1)) & "', '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Microsoft.VisualBasic.Right(Arr(2), 3)) & "', '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Arr(3)) & "', '" &
                    Convert.ToBase64String(referencia.DigestValue) & "', '" & Convert.ToBase64String(firmaXml.SignatureValue) & "');")

                End If

                ' The signature is appended only after ComputeSignature. Thanks to the enveloped
                ' transform, adding it does not change the digest it already holds.
                signNode.AppendChild(firmaXml.GetXml())


                '-Una vez creada la firma en nuestro objeto xmlD, la guardamos en disco:
                Using ms As New MemoryStream
                    ' UTF8Encoding(False) writes UTF-8 without a byte order mark, so the file
                    ' starts directly with the XML declaration or root element.
                    Using writer As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings() With {.Encoding = New UTF8Encoding(False)})
                        xmlD.WriteTo(writer)

                    End Using
                    xmlSigned = Convert.ToBase64String(ms.ToArray)
                End Using
                System.IO.File.WriteAllBytes(ConstantesDE.Formatos.xmlSignedFilename, System.Convert.FromBase64String(xmlSigned))

                Dim cFilename As String = System.IO.Path.GetFileName(ConstantesDE.Formatos.xmlSignedFilename)
                Dim cPath As String = System.IO.Path.GetDirectoryName(ConstantesDE.Formatos.xmlSignedFilename) & "\"
                Dim cFilenameZip As String = cFilename.Replace(".xml", ".zip")
                Dim cFilepath As String = cPath & cFilenameZip

                ' --- Empaquetar ZIP con reintentos y validación (ante archivos bloqueados por antivirus) ---
                Dim zipc As Boolean = False
                ' Makes up to four attempts, deleting any earlier zip first. After each failure it
                ' waits 250 ms times the attempt number (250, 500, 750 and 1000 ms), even after
                ' the last one.
                For attempt As Integer = 1 To 4
                    Try
                        If System.IO.File.Exists(cFilepath) Then
                            My.Computer.FileSystem.DeleteFile(cFilepath)
                        End If

                        Using zip As Ionic.Utils.Zip.ZipFile = New Ionic.Utils.Zip.ZipFile(cFilepath)
                            zip.AddFile(ConstantesDE.Formatos.xmlSignedFilename, "")
                            zip.Save()
                        End Using

                        ' An attempt counts as a success only if the zip file exists after Save,
                        ' and a missing file without an exception also leads to another try.
                        If System.IO.File.Exists(cFilepath) Then
                            zipc = True
                            Exit For
                        End If
                    Catch ex As Exception
                        Try
                            EventLogHelper.LogError($"FirmaXml.firmar: reintento empaquetado {attempt}/4", ex, cArchivo)
                        Catch
                        End Try
                        System.Threading.Thread.Sleep(250 * attempt)
                    End Try
                Next

                ' Limpieza del XML plano
                Try
                    ' The unsigned input is deleted even when packaging failed, and any error from
                    ' the deletion is ignored.
                    System.IO.File.Delete(cFileXML)
                Catch
                End Try

                If zipc = False Then Return ""
                Return cFilepath
            Finally
                If msXml IsNot Nothing Then
                    msXml.Dispose()
                End If
                ' Clear releases the key held by the in-memory provider, and certificadoX509.Reset
                ' frees the certificate's resources on both the success and the failure paths.
                If rsaKey IsNot Nothing Then
                    rsaKey.Clear()
                End If
                certificadoX509.Reset()
            End Try
        Catch ex As Exception
            Try
                ' Any failure in loading, signing, saving or the database insert ends here.
                ' Callers therefore see an empty string whatever the cause, and logging errors are
                ' themselves suppressed.
                EventLogHelper.LogError("FirmaXml.firmar", ex, cArchivo)
            Catch
            End Try
            Return ""
        End Try
    End Function

    Private Function CargarLlaveRSA(rutaP12 As String, clave As String) As System.Security.Cryptography.RSA
        ' Leemos el PKCS#12 con BouncyCastle y construimos un RSA en memoria con el flag CreateEphemeralKey,
        ' evitando la persistencia de la llave en disco.
        Using fs As New FileStream(rutaP12, FileMode.Open, FileAccess.Read)
            Dim store = New Pkcs12StoreBuilder().Build()
            store.Load(fs, clave.ToCharArray())

            Dim [alias] As String = Nothing
            ' Takes the first alias that holds a private key entry, in the order the store yields
            ' them. Any later key entries in the same file are ignored.
            For Each a As String In store.Aliases
                If store.IsKeyEntry(a) Then
                    [alias] = a
                    Exit For
                End If
            Next
            If [alias] Is Nothing Then Throw New InvalidOperationException("El certificado (.p12) no contiene llave privada.")

            ' Extraer parámetros de llave privada RSA desde BouncyCastle y llevarlos a CSP en memoria
            Dim bcKey = DirectCast(store.GetKey([alias]).Key, Org.BouncyCastle.Crypto.Parameters.RsaPrivateCrtKeyParameters)
            ' The DirectCast throws when the key in the file is not an RSA CRT private key, and
            ' that exception reaches firmar's outer handler. The resulting parameters are then
            ' imported into the ephemeral provider.
            Dim rsaParams = Org.BouncyCastle.Security.DotNetUtilities.ToRSAParameters(bcKey)
            Dim csp As New CspParameters(24) With {.Flags = CspProviderFlags.CreateEphemeralKey}
            Dim provider As New RSACryptoServiceProvider(csp)
            provider.ImportParameters(rsaParams)
            Return provider
        End Using
    End Function

End Class
End Namespace
