Imports MySql.Data.MySqlClient
Imports RalraLio

' The program keeps its session in shared modules (BDTools.cnMySQL, Declaraciones...), so the
' test classes must not run at the same time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Conexión de las pruebas a la MariaDB local, armada como la arma el programa: el servidor,
''' el puerto y la BD que el programa lee del registro (Declaraciones) apuntan a 127.0.0.1, y
''' la empresa se abre con BDTools.Conectar y la cuenta de servicio nanouser.
''' </summary>
Public NotInheritable Class TestDb
    Public Const Servidor As String = "127.0.0.1"
    Public Const Puerto As String = "3306"
    Public Const Empresa As String = "ralralio_demo"
    Public Const RucEmpresa As String = "20000000001"
    Public Const Usuario As String = "admin"
    Public Const Clave As String = "admin123"

    Private Sub New()
    End Sub

    ''' <summary>Deja en Declaraciones los valores que el programa toma del registro.</summary>
    Public Shared Sub Configurar()
        TestUi.VigilarDialogos()
        Declaraciones.ServerIPBD = Servidor
        Declaraciones.Puerto = Puerto
        Declaraciones.BDNom = Empresa
        ' Como al iniciar el programa (LoginsUser.Usuario_Load): la carpeta tmp donde se imprime.
        Declaraciones.creatmp(Declaraciones.Ruta)
    End Sub

    ''' <summary>Abre la BD de la empresa en BDTools.cnMySQL (lo que usan BDTools, Conexion y DatabaseHelper).</summary>
    Public Shared Sub ConectarEmpresa(Optional usuario As String = Usuario)
        Configurar()
        If Not BDTools.Conectar(Servidor, "nanouser", ConstantesDE.EspacioNombres.PassowrdRoot, Empresa, CInt(Puerto), False) Then
            Throw New InvalidOperationException("MariaDB (" & Empresa & "): " & BDTools.LastConnectErrorMsg)
        End If
        BDTools._usuarioLogueado = usuario
    End Sub

    ''' <summary>Conexión abierta a la BD central "sociedades" (LoginCentral.CadenaSociedades).</summary>
    Public Shared Function Sociedades() As MySqlConnection
        Configurar()
        Dim cn As New MySqlConnection(LoginCentral.CadenaSociedades())
        cn.Open()
        Return cn
    End Function
End Class
