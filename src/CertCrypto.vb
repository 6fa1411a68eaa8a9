Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Cifrado simétrico AES-256 de blobs (certificado .pfx) para guardarlos en BD.
''' Formato: [IV 16 bytes][ciphertext]. La clave se deriva con SHA-256 de un
''' secreto fijo. No es gestión de claves de producción (va hardcodeado en la
''' DLL), pero mantiene el .pfx en reposo dentro de tbl_empresa_pfx fuera del
''' alcance de un SELECT trivial.
''' </summary>
Public Module CertCrypto
    Private Const SECRETO As String = "<CERT_STORE_SECRET>"

    ''' <summary>
    ''' SHA-256 of the fixed UTF-8 secret always yields 32 bytes, matching KeySize 256. The key
    ''' is the same on every call, so Descifrar can read what Cifrar wrote.
    ''' </summary>
    Private Function ClaveAES() As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(SECRETO))
        End Using
    End Function

    ''' <summary>Cifra bytes -> bytes ([IV][datos]).</summary>
    Public Function Cifrar(datos As Byte()) As Byte()
        If datos Is Nothing Then datos = New Byte() {}
        Using algoritmo As Aes = Aes.Create()
            algoritmo.KeySize = 256 : algoritmo.BlockSize = 128 : algoritmo.Mode = CipherMode.CBC : algoritmo.Padding = PaddingMode.PKCS7
            algoritmo.Key = ClaveAES()
            ' A fresh random IV is used per call and written ahead of the ciphertext;
            ' Descifrar reads it back from the first 16 bytes.
            algoritmo.GenerateIV()
            Using ms As New MemoryStream()
                ms.Write(algoritmo.IV, 0, algoritmo.IV.Length)
                Using cs As New CryptoStream(ms, algoritmo.CreateEncryptor(), CryptoStreamMode.Write)
                    cs.Write(datos, 0, datos.Length)
                    ' Writes the final PKCS7 block before ms is read. Example: 20 input bytes
                    ' give 16 IV + 32 ciphertext = 48 bytes.
                    cs.FlushFinalBlock()
                End Using
                Return ms.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>Descifra bytes ([IV][datos]) -> bytes originales.</summary>
    Public Function Descifrar(blob As Byte()) As Byte()
        ' An empty input still encrypts to 32 bytes (IV plus one padding block), so 16 bytes
        ' or fewer cannot be a Cifrar output.
        If blob Is Nothing OrElse blob.Length <= 16 Then Return New Byte() {}
        Using algoritmo As Aes = Aes.Create()
            algoritmo.KeySize = 256 : algoritmo.BlockSize = 128 : algoritmo.Mode = CipherMode.CBC : algoritmo.Padding = PaddingMode.PKCS7
            algoritmo.Key = ClaveAES()
            Dim iv(15) As Byte
            Array.Copy(blob, 0, iv, 0, 16)
            algoritmo.IV = iv
            Using ms As New MemoryStream()
                Using cs As New CryptoStream(ms, algoritmo.CreateDecryptor(), CryptoStreamMode.Write)
                    cs.Write(blob, 16, blob.Length - 16)
                    ' A different key or a corrupted blob fails the padding check here, and
                    ' the exception propagates to the caller.
                    cs.FlushFinalBlock()
                End Using
                Return ms.ToArray()
            End Using
        End Using
    End Function

    Public Function CifrarTexto(s As String) As Byte()
        Return Cifrar(Encoding.UTF8.GetBytes(If(s, "")))
    End Function

    Public Function DescifrarTexto(blob As Byte()) As String
        ' Any decryption failure returns "" instead of throwing.
        Try : Return Encoding.UTF8.GetString(Descifrar(blob)) : Catch : Return "" : End Try
    End Function
End Module
