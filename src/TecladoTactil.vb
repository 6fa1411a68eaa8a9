Imports System.Runtime.InteropServices

''' <summary>
'''Manejo del teclado en pantallas tactiles:
'''
''' 1) Deteccion de teclado fisico: enumera los dispositivos conectados al SO
'''   via el API nativo GetRawInputDeviceList (user32) y descarta los que son
'''   el teclado de sesion remota (RDP_KBD) o virtuales.
'''
''' 2) Activacion manual: el caller puede llamar a MostrarTecladoTactil()
'''   en cualquier momento para presentar el teclado en pantalla.
'''
''' 3) Auto-disparo al enfocar: el caller puede enganchar los controles del
'''   form con EngancharTeclado(...). El enfoque sobre cualquiera de ellos
'''   dispara MostrarTecladoTactil() solo si UsarTecladoVirtual() lo indica
'''   (clave "TecladoVirtual" = auto/1/0). En modo auto el prioritario es el
'''   teclado fisico: si hay uno conectado no se presenta; solo se activa si
'''   NO se detecta ningun teclado fisico.
''' </summary>
Public Module TecladoTactil

    ' ====================================================================
    ' Deteccion de teclado fisico - API nativo GetRawInputDeviceList
    ' ====================================================================
    Private Const RIM_TYPEKEYBOARD As UInteger = 1
    ''' <summary>
    ''' With this command the size is reported in characters, not bytes.
    ''' </summary>
    Private Const RIDI_DEVICENAME As UInteger = &H20000007UI

    ''' <summary>
    ''' Sequential layout matches the native struct. Marshal.SizeOf includes padding, so the size is
    ''' 16 bytes in a 64-bit process.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure RAWINPUTDEVICELIST
        Public hDevice As IntPtr
        Public dwType As UInteger
    End Structure

    <DllImport("user32.dll", SetLastError:=True)>
    Private Function GetRawInputDeviceList(ByVal pRawInputDeviceList As IntPtr,
                                           ByRef puiNumDevices As UInteger,
                                           ByVal cbSize As UInteger) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function GetRawInputDeviceInfoW(ByVal hDevice As IntPtr,
                                            ByVal uiCommand As UInteger,
                                            ByVal pData As IntPtr,
                                            ByRef pcbSize As UInteger) As Integer
    End Function

    ' Decision estable para la vida del proceso: recorrer los dispositivos en
    ' cada enfoque repite un trabajo redundante y podria dar un resultado
    ' distinto al del arranque. Se calcula una vez.
    Private _decision As Integer = -1

    ''' <summary>
    '''Indica si hay algun teclado fisico conectado, descontando el teclado de
    '''la sesion remota (RDP_KBD) y los virtuales. Si la enumeracion falla, asume
    '''que SI hay teclado fisico, es la opcion que deja la pantalla virtual apagada.
    ''' </summary>
    Public Function HayTecladoFisico() As Boolean
        Try
            Dim numDevs As UInteger = 0
            ' The size must match the native struct, otherwise both calls fail.
            Dim sizeEstructura As UInteger = CUInt(Marshal.SizeOf(GetType(RAWINPUTDEVICELIST)))

            ' La primera llamada obtiene la cantidad de dispositivos
            If GetRawInputDeviceList(IntPtr.Zero, numDevs, sizeEstructura) < 0 Then
                Return True
            End If
            ' No input devices at all counts as no physical keyboard, so in auto mode the
            ' on-screen keyboard is shown.
            If numDevs = 0 Then Return False

            ' Buffer is count × struct size, for example 5 devices × 16 bytes = 80 bytes.
            Dim buf As IntPtr = Marshal.AllocHGlobal(CInt(sizeEstructura * numDevs))
            Try
                ' This call also fails if devices were added since the count was taken. That case
                ' is treated as a keyboard being present.
                If GetRawInputDeviceList(buf, numDevs, sizeEstructura) < 0 Then
                    Return True
                End If

                Dim cuenta As Integer = 0
                For i As Integer = 0 To CInt(numDevs) - 1
                    Dim rdl = CType(Marshal.PtrToStructure(
                        IntPtr.Add(buf, i * CInt(sizeEstructura)),
                        GetType(RAWINPUTDEVICELIST)), RAWINPUTDEVICELIST)

                    If rdl.dwType = RIM_TYPEKEYBOARD Then
                        ' Devices whose name cannot be read come back as "" and are not counted.
                        Dim nombre As String = NombreDispositivo(rdl.hDevice).ToUpperInvariant()
                        ' Los nombres con "RDP_KBD" o "VIRTUAL" se descartan
                        ' del conteo.
                        If nombre.Length > 0 AndAlso nombre.IndexOf("RDP_KBD") < 0 AndAlso nombre.IndexOf("VIRTUAL") < 0 Then
                            cuenta += 1
                        End If
                    End If
                Next

                Return cuenta > 0
            Finally
                ' Runs on every exit path, including the early Return inside this Try.
                Marshal.FreeHGlobal(buf)
            End Try
        Catch
            ' Ante cualquier excepcion, asumimos que hay teclado fisico para no
            ' presentar la pantalla virtual sin necesidad.
            Return True
        End Try
    End Function

    Private Function NombreDispositivo(ByVal h As IntPtr) As String
        Try
            Dim tamano As UInteger = 0
            ' With a null buffer this call only reports the name length.
            GetRawInputDeviceInfoW(h, RIDI_DEVICENAME, IntPtr.Zero, tamano)
            If tamano = 0 Then Return ""

            ' Length is in UTF-16 characters at 2 bytes each, for example 60 characters need 120
            ' bytes.
            Dim buf As IntPtr = Marshal.AllocHGlobal(CInt(tamano) * 2)
            Try
                If GetRawInputDeviceInfoW(h, RIDI_DEVICENAME, buf, tamano) < 0 Then Return ""
                Return Marshal.PtrToStringUni(buf)
            Finally
                Marshal.FreeHGlobal(buf)
            End Try
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    '''Lee la clave "TecladoVirtual" de la configuracion y responde si corresponde
    '''auto-mostrar el teclado tactil al enfocar un control. En modo auto (el valor
    '''por defecto) el prioritario es el teclado fisico: si hay uno conectado no se
    '''presenta; solo se activa cuando NO se detecta ningun teclado fisico.
    '''Tiene cache interno.
    ''' </summary>
    Public Function UsarTecladoVirtual() As Boolean
        ' Once decided, configuration changes or keyboards plugged in later have no effect until
        ' the process restarts.
        If _decision >= 0 Then Return _decision = 1

        Dim resultado As Boolean
        Try
            ' Any unrecognised value, including an empty one, falls through to auto.
            Dim modo As String = ConfigServidorMod.LeerConfig(
                "TecladoVirtual", "TecladoVirtual", "auto").Trim().ToLowerInvariant()

            Select Case modo
                Case "1", "si", "true", "on", "forzar"
                    resultado = True
                Case "0", "no", "false", "off"
                    resultado = False
                Case Else
                    ' Se activa solo si no hay teclado fisico.
                    resultado = Not HayTecladoFisico()
            End Select
        Catch
            ' Ante error: apagado.
            resultado = False
        End Try

        ' A result caused by an error is cached as well.
        _decision = If(resultado, 1, 0)
        Return resultado
    End Function

    ' ====================================================================
    ' Disparo del motor nativo y bindings por codigo
    ' ====================================================================

    ''' <summary>
    '''Lanza el teclado virtual de Windows (TabTip, o OSK si TabTip no existe).
    '''Es una funcion del modulo, no un metodo de formulario, para que cualquier
    '''punto del flujo (boton, enfoque de control) la invoque sin atarse a un
    '''formulario concreto.
    ''' </summary>
    Public Sub MostrarTecladoTactil()
        Try
            Dim Tab As String = IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles),
                "Microsoft Shared\ink\TabTip.exe")
            If IO.File.Exists(Tab) Then
                Process.Start(Tab)
            Else
                ' TabTip ausente, fallback al OSK.
                Process.Start("C:\Windows\System32\osk.exe")
            End If
        Catch
            Try
                ' Last resort: launching by name relies on the system search path.
                Process.Start("osk.exe")
            Catch
                ' Si no se puede, se ignora en modo silencioso.
            End Try
        End Try
    End Sub

    ''' <summary>
    '''Engancha los controles pasados al despliegue automatico del teclado
    '''tactil en el enfoque. La decision de mostrarlo queda en UsarTecladoVirtual.
    ''' </summary>
    Public Sub EngancharTeclado(ByVal ParamArray controles() As Control)
        ' A Nothing array is ignored and Nothing entries are skipped.
        If controles Is Nothing Then Return
        For Each c As Control In controles
            ' Hooking the same control twice adds two handlers, so each focus would launch the
            ' keyboard twice.
            If c IsNot Nothing Then AddHandler c.Enter, AddressOf ControlEnfocado
        Next
    End Sub

    Private Sub ControlEnfocado(ByVal sender As Object, ByVal e As EventArgs)
        If UsarTecladoVirtual() Then MostrarTecladoTactil()
    End Sub

End Module
