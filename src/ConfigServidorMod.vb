Imports MySql.Data.MySqlClient

''' <summary>Configuración única del servidor (IP + BD) y escaneo, al estilo del módulo de migraciones.</summary>
Module ConfigServidorMod
    Private Const HKCU_TERMINAL As String = "HKEY_CURRENT_USER\Software\NANO Invoice\Terminal"
    Private Const HKLM_SETTING As String = "HKEY_LOCAL_MACHINE\Software\Wow6432Node\NANO Invoice\Setting"

    ''' <summary>HKCU de este equipo manda sobre HKLM del servidor (GPO machine-wide).</summary>
    Public Function LeerConfig(nombreHKCU As String, nombreHKLM As String, valorDefecto As String) As String
        ' HKCU is read first. An empty value, a whitespace-only value or a read error falls
        ' through to HKLM and then to valorDefecto, so a blank per-user entry never hides the
        ' machine setting.
        Try
            ' GetValue returns Nothing when the key itself is missing, and Convert.ToString turns
            ' that into an empty string so Trim cannot throw.
            Dim v = Convert.ToString(My.Computer.Registry.GetValue(HKCU_TERMINAL, nombreHKCU, "")).Trim()
            If v.Length > 0 Then Return v
        Catch
        End Try
        Try
            Dim v = Convert.ToString(My.Computer.Registry.GetValue(HKLM_SETTING, nombreHKLM, "")).Trim()
            If v.Length > 0 Then Return v
        Catch
        End Try
        Return valorDefecto
    End Function

    ' Cuenta de servicio fija: usuario 'nanouser'.
    Private Function CadenaServicio(servidor As String, puerto As String, Optional bd As String = "") As String
        ' A blank port becomes 3306. GuardarConfigServidor and the form apply the same default.
        Dim p As String = If(String.IsNullOrWhiteSpace(puerto), "3306", puerto.Trim())
        ' Without bd no Database= part is added and the connection opens at server level, which
        ' EscanearServidor needs in order to list the schemas.
        Dim db As String = If(String.IsNullOrWhiteSpace(bd), "", "Database=" & bd & ";")
        Return "Server=" & servidor & ";Port=" & p & ";" & db &
               "User Id=nanouser;Password=" & CredencialesBD.ClaveBD & ";SslMode=Preferred;Connection Timeout=6;Charset=utf8mb4;"
    End Function

    Public Function PuedeConectar(servidor As String, puerto As String, bd As String) As Boolean
        ' A blank server returns False without trying to connect, so startup shows the dialog.
        If String.IsNullOrWhiteSpace(servidor) Then Return False
        Try
            Using con As New MySqlConnection(CadenaServicio(servidor, puerto, bd))
                con.Open()
                Return con.State = ConnectionState.Open
            End Using
        Catch
            ' Every failure, whether a bad host, wrong credentials or a missing database,
            ' collapses to False and the reason is lost.
            Return False
        End Try
    End Function

    ''' <summary>Lista las bases del servidor y detecta si hay schema "sociedades" y si el usuario
    ''' tiene acceso (error 1045 = credenciales incorrectas, no es falta de privilegios).</summary>
    Public Function EscanearServidor(servidor As String, puerto As String,
                                       ByRef tieneSociedades As Boolean,
                                       ByRef errorMsg As String) As List(Of String)
        Dim bases As New List(Of String)
        tieneSociedades = False
        errorMsg = ""
        Try
            Using con As New MySqlConnection(CadenaServicio(servidor, puerto))
                con.Open()
                ' The comparison yields 1 for 'sociedades', so it sorts first and the rest follow
                ' alphabetically.
                Using cmd As New MySqlCommand(
                    "SELECT SCHEMA_NAME FROM information_schema.SCHEMATA " &
                    "WHERE SCHEMA_NAME = 'sociedades' OR SCHEMA_NAME LIKE 'ralralio%' " &
                    "ORDER BY (SCHEMA_NAME='sociedades') DESC, SCHEMA_NAME", con)
                    Using r As MySqlDataReader = cmd.ExecuteReader()
                        While r.Read()
                            Dim nom = r.GetString(0)
                            If String.Equals(nom, "sociedades", StringComparison.OrdinalIgnoreCase) Then tieneSociedades = True
                            bases.Add(nom)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As MySqlException
            ' 1045 is the MySQL server error for a rejected user or password.
            If ex.Number = 1045 Then
                errorMsg = "Acceso denegado: el servidor no tiene la cuenta de servicio 'nanouser' " &
                           "o su clave no coincide."
            Else
                errorMsg = $"No se pudo escanear ({ex.Number}): {ex.Message}"
            End If
        Catch ex As Exception
            errorMsg = "No se pudo conectar al servidor. Verifique la IP/nombre y el puerto."
        End Try
        ' The list is returned even after a failure and may hold rows read before the error, so
        ' callers must check errorMsg first.
        Return bases
    End Function

    ''' <summary>Persiste la configuración. Se graba también en el Registry en formato compatible
    ''' con los valores anteriores (Servidor/BD/Puerto) para que el resto de módulos la tomen.</summary>
    Public Sub GuardarConfigServidor(servidor As String, puerto As String, bd As String)
        Dim p As String = If(String.IsNullOrWhiteSpace(puerto), "3306", puerto.Trim())

        ' HKCU (por-usuario) manda sobre HKLM (máquina).
        Try
            ' The HKCU block and the HKLM block each swallow their own errors, so an HKLM write
            ' that fails without admin rights does not undo the HKCU values.
            My.Computer.Registry.SetValue(HKCU_TERMINAL, "Servidor", servidor)
            My.Computer.Registry.SetValue(HKCU_TERMINAL, "BD", bd)
            My.Computer.Registry.SetValue(HKCU_TERMINAL, "Puerto", p)
        Catch
        End Try

        ' HKLM (servidor / todos los equipos) escrito best-effort
        Try
            ' The machine value is named ServidorBD, while the per-user one is Servidor.
            ' LeerConfig gets both names.
            My.Computer.Registry.SetValue(HKLM_SETTING, "ServidorBD", servidor)
            My.Computer.Registry.SetValue(HKLM_SETTING, "BD", bd)
            My.Computer.Registry.SetValue(HKLM_SETTING, "Puerto", p)
        Catch
        End Try
    End Sub

    ''' <summary>Al inicio: si no hay BD del sistema o no se puede conectar, muestra la configuración
    ''' para que el usuario la corrija (y actualiza las variables si se guarda).</summary>
    Public Sub AsegurarConfiguracionServidor()
        Try
            If PuedeConectar(Declaraciones.ServerIPBD, Declaraciones.Puerto, Declaraciones.BDNom) Then Return
            Using frm As New frmConfigServidor()
                frm.CargarValores(Declaraciones.ServerIPBD, Declaraciones.Puerto, Declaraciones.BDNom)
                If frm.ShowDialog() = DialogResult.OK Then
                    ' The values are re-read from the registry instead of the form, so they follow
                    ' the HKCU-over-HKLM order. If both writes failed, the defaults apply.
                    Declaraciones.ServerIPBD = LeerConfig("Servidor", "ServidorBD", "localhost")
                    Declaraciones.BDNom = LeerConfig("BD", "BD", "ralralio")
                    Declaraciones.Puerto = LeerConfig("Puerto", "Puerto", "3306")
                End If
            End Using
        Catch ex As Exception
            ' The error is logged and not rethrown, so startup continues with whatever
            ' Declaraciones already holds.
            EventLogHelper.LogError("AsegurarConfiguracionServidor", ex, Nothing)
        End Try
    End Sub
End Module
