Imports System.Security.Cryptography.X509Certificates

Module vigenciacertificado

    ''' <summary>
    ''' This is Integer.MinValue, so it can never equal a real day count, including the negative
    ''' counts returned for expired certificates.
    ''' </summary>
    Public Const CERT_ERROR_LECTURA As Integer = -2147483648

    Public Function ValidaVigenciaCertificado(certFilePath As String, certPassword As String) As Integer
        Try
            Using cert As New X509Certificate2(certFilePath, certPassword)
                Dim expireUtc As DateTime = cert.NotAfter.ToUniversalTime()
                Dim nowUtc As DateTime = DateTime.UtcNow

                ' Floor rounds down. Example: 1.5 days left gives 1, and expired half a day ago gives
                ' -1.
                Return CInt(Math.Floor((expireUtc - nowUtc).TotalDays))
            End Using

        Catch ex As Exception
            Return CERT_ERROR_LECTURA
        End Try
    End Function

    Public Function FechaVencimientoCertificado(certFilePath As String, certPassword As String) As DateTime?
        Try
            Using cert As New X509Certificate2(certFilePath, certPassword)
                Return cert.NotAfter
            End Using
        Catch
            Return Nothing
        End Try
    End Function

End Module
