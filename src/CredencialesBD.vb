Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Resuelve la clave de la base de datos del programa sin tenerla como texto
''' plano en el registro. Cadena de búsqueda (la primera que exista gana):
'''   1) HKLM\Software\Wow6432Node\NANO Invoice\Setting   (clave del admin)
'''   2) HKCU\Software\NANO Invoice\Terminal               (clave del terminal)
'''   3) Constante de reserva (última escala)
''' Los valores del registro van protegidos con DPAPI (ámbito máquina) y en
''' Base64; este módulo los descifra para devolver la clave.
''' El descifrado solo funciona en la misma máquina que los cifró, así que un
''' valor copiado a otro equipo no se podrá leer allí.
''' </summary>
Public Module CredencialesBD

    Private Const HKCU_TERMINAL As String = "HKEY_CURRENT_USER\Software\NANO Invoice\Terminal"
    Private Const HKLM_SETTING As String = "HKEY_LOCAL_MACHINE\Software\Wow6432Node\NANO Invoice\Setting"
    Private Const NOMBRE_VALOR As String = "ClaveBD"
    Private Const CLAVE_DE_RESERVA As String = ConstantesDE.EspacioNombres.PassowrdRoot

    ' Calculada una sola vez por ejecución; la clave no cambia en vuelo.
    Private _resuelta As String = Nothing

    Public ReadOnly Property ClaveBD As String
        Get
            ' The result is cached on first read, including the fallback. A registry value written
            ' later is only seen after a restart.
            If _resuelta Is Nothing Then _resuelta = Resolver()
            Return _resuelta
        End Get
    End Property

    Private Function Resolver() As String
        ' 1) Clave del admin (HKLM). Prevalece sobre la del terminal.
        Dim clave As String = LeerProtegido(HKLM_SETTING)
        ' An empty decrypted value counts as missing and moves on to the next source.
        If clave.Length > 0 Then Return clave

        ' 2) Registro del usuario terminal (HKCU).
        clave = LeerProtegido(HKCU_TERMINAL)
        If clave.Length > 0 Then Return clave

        ' 3) Reserva cuando ninguna de las dos rutas tiene la clave.
        Return CLAVE_DE_RESERVA
    End Function

    ''' <summary>
    ''' Lee el valor 'ClaveBD' de una ruta de registro y lo descifra desde
    ''' Base64(DPAPI(LocalMachine(UTF8))). Devuelve "" (cadena vacía) si el
    ''' valor no existe o no se puede descifrar; nunca lanza.
    ''' </summary>
    Private Function LeerProtegido(raiz As String) As String
        Try
            ' GetValue returns Nothing when the key is missing, and "" when the value is missing.
            ' Convert.ToString turns Nothing into "", so both end at the next line.
            Dim claveProtegida As String = Convert.ToString(My.Computer.Registry.GetValue(raiz, NOMBRE_VALOR, "")).Trim()
            If claveProtegida.Length = 0 Then Return ""
            ' LocalMachine scope lets any account on this machine decrypt. Bad Base64, or data
            ' protected on another machine, throws.
            Dim bytes As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(claveProtegida), Nothing, DataProtectionScope.LocalMachine)
            Return Encoding.UTF8.GetString(bytes)
        Catch
            ' Every failure becomes "" so Resolver can fall through to the next source.
            Return ""
        End Try
    End Function

End Module
