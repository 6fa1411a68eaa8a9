''' <summary>Acceso MULTI-BD de la cola de impresión. Deriva la cadena de
''' conexión de cada sociedad a partir de la cadena base (misma cuenta/password),
''' cambiando la BDNom y, si la empresa se accede por otro servidor
''' (ServerIPBD/DBPort), el host y el puerto.</summary>
Public Module HubEmpresas

    Public Class Empresa
        Public Property Id As String = ""
        Public Property Nombre As String = ""
        Public Property BDNom As String = ""
        Public Property Cs As String = ""
        ''' <summary>
        ''' Modo and Terminal are filled only by EmpresaDeToken. Empresas leaves them at "" and 0.
        ''' </summary>
        Public Property Modo As String = ""      ' modo del token que la identificó
        Public Property Terminal As Integer = 0
    End Class

    Private Function CadenaBase() As String
        ' When DatabaseHelper has no connection string, the string from LoginCentral is used.
        Dim s = DatabaseHelper.ConnectionString
        If String.IsNullOrWhiteSpace(s) Then s = LoginCentral.CadenaSociedades()
        Return s
    End Function

    Public Function CsPara(bd As String) As String
        ' Changes only the database. Server, port and credentials come from the base string,
        ' unlike ArmarEmpresa, which can also change server and port.
        Dim b = New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(CadenaBase()) With {.Database = bd}
        Return b.ConnectionString
    End Function

    Private Function CsSociedades() As String
        Return CsPara("sociedades")
    End Function

    Public Function Empresas() As List(Of Empresa)
        Dim lista As New List(Of Empresa)
        Try
            ' Lists only companies with estado = 1 and a non-empty BDNom.
            Dim dt = Consultar(CsSociedades(),
                "SELECT id, Nombre, BDNom, IFNULL(ServerIPBD,'') srv, IFNULL(DBPort,0) prt FROM tbl_empresas WHERE estado=1 AND IFNULL(BDNom,'')<>''")
            For Each r As DataRow In dt.Rows
                lista.Add(ArmarEmpresa(Convert.ToString(r("id")), Convert.ToString(r("Nombre")),
                                       Convert.ToString(r("BDNom")), Convert.ToString(r("srv")), Convert.ToString(r("prt"))))
            Next
        Catch ex As Exception
            EventLogHelper.LogError("HubEmpresas.Empresas", ex, Nothing)
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Returns Nothing for a blank token, an unmatched or inactive token or company, or any error.
    ''' If several rows match, the first one is used.
    ''' </summary>
    Public Function EmpresaDeToken(token As String, ip As String) As Empresa
        If String.IsNullOrWhiteSpace(token) Then Return Nothing
        Try
            Dim dt = Consultar(CsSociedades(),
                "SELECT d.id_empresa, d.modo, IFNULL(d.id_terminal,0) id_terminal, e.Nombre, e.BDNom, " &
                "IFNULL(e.ServerIPBD,'') srv, IFNULL(e.DBPort,0) prt " &
                "FROM tbl_api_dispositivos d JOIN tbl_empresas e   ON e.id = d.id_empresa COLLATE utf8mb4_unicode_ci WHERE d.token=@t AND d.activo=1 AND e.estado=1",
                Par("@t", token))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
            Dim r As DataRow = dt.Rows(0)
            Dim emp = ArmarEmpresa(Convert.ToString(r("id_empresa")), Convert.ToString(r("Nombre")),
                                   Convert.ToString(r("BDNom")), Convert.ToString(r("srv")), Convert.ToString(r("prt")))
            emp.Modo = Convert.ToString(r("modo"))
            emp.Terminal = Convert.ToInt32(r("id_terminal"))
            ' Last use and IP are updated only after a match, and a Nothing ip is stored as "".
            EjecutarNoQuery(CsSociedades(),
                "UPDATE tbl_api_dispositivos SET ultimo_uso=NOW(), ultimo_ip=@ip WHERE token=@t",
                Par("@ip", If(ip, "")), Par("@t", token))
            Return emp
        Catch ex As Exception
            EventLogHelper.LogError("HubEmpresas.EmpresaDeToken", ex, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A blank srv keeps the base server. prt "0" (from IFNULL) or a non-numeric value keeps the
    ''' base port, while "3307" sets port 3307.
    ''' </summary>
    Private Function ArmarEmpresa(id As String, nombre As String, bd As String, srv As String, prt As String) As Empresa
        Dim b = New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(CadenaBase()) With {.Database = bd}
        If Not String.IsNullOrWhiteSpace(srv) Then b.Server = srv
        Dim p As UInteger
        If UInteger.TryParse(prt, p) AndAlso p > 0 Then b.Port = p
        Return New Empresa With {.Id = id, .Nombre = nombre, .BDNom = bd, .Cs = b.ConnectionString}
    End Function

    ''' <summary>
    ''' Opens and closes its own connection per call. Connection and query errors propagate to the
    ''' caller.
    ''' </summary>
    Public Function Consultar(cs As String, sql As String, ParamArray params() As MySql.Data.MySqlClient.MySqlParameter) As DataTable
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(cs)
            cn.Open()
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, cn)
                If params IsNot Nothing AndAlso params.Length > 0 Then cmd.Parameters.AddRange(params)
                Using da As New MySql.Data.MySqlClient.MySqlDataAdapter(cmd)
                    Dim dt As New DataTable : da.Fill(dt) : Return dt
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when the query yields no rows, and DBNull when the value is NULL.
    ''' Convert.ToString turns both into "".
    ''' </summary>
    Public Function Escalar(cs As String, sql As String, ParamArray params() As MySql.Data.MySqlClient.MySqlParameter) As Object
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(cs)
            cn.Open()
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, cn)
                If params IsNot Nothing AndAlso params.Length > 0 Then cmd.Parameters.AddRange(params)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the number of affected rows. Callers here ignore it.
    ''' </summary>
    Public Function EjecutarNoQuery(cs As String, sql As String, ParamArray params() As MySql.Data.MySqlClient.MySqlParameter) As Integer
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(cs)
            cn.Open()
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, cn)
                If params IsNot Nothing AndAlso params.Length > 0 Then cmd.Parameters.AddRange(params)
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A Nothing value is sent as DBNull.Value, that is SQL NULL.
    ''' </summary>
    Private Function Par(nombre As String, valor As Object) As MySql.Data.MySqlClient.MySqlParameter
        Return New MySql.Data.MySqlClient.MySqlParameter(nombre, If(valor, DBNull.Value))
    End Function

End Module
