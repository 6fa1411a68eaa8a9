Imports MySql.Data.MySqlClient

''' <summary>
''' Acceso parametrizado a la BD de la empresa activa. Cada llamada abre su propia
''' conexión con la cadena que armó BDTools.Conectar (DBconnSTR), aplica la identidad
''' de sesión y la cierra al terminar; las variantes con transacción usan la conexión
''' de la transacción. Los errores se propagan al llamador.
''' </summary>
Public Class DatabaseHelper

    ''' <summary>Cadena de la empresa conectada (la de cnMySQL).</summary>
    Public Shared ReadOnly Property ConnectionString As String
        Get
            If Not String.IsNullOrWhiteSpace(BDTools.DBconnSTR) Then Return BDTools.DBconnSTR
            Return If(BDTools.cnString, "")
        End Get
    End Property

    ''' <summary>Conexión nueva, sin abrir.</summary>
    Public Shared Function GetConnection() As MySqlConnection
        Return New MySqlConnection(ConnectionString)
    End Function

    Private Shared Function Abrir() As MySqlConnection
        Dim cn As MySqlConnection = GetConnection()
        cn.Open()
        IdentidadSesion.Aplicar(cn)
        Return cn
    End Function

    ' Runs fn on a command built with the parameters, and frees the parameters afterwards
    ' (also on error) so the caller can pass the same array to another call.
    Private Shared Function Ejecutar(Of T)(cn As MySqlConnection, tx As MySqlTransaction, sql As String,
                                          parameters As MySqlParameter(), fn As Func(Of MySqlCommand, T)) As T
        Using cmd As New MySqlCommand(sql, cn, tx)
            Try
                If parameters IsNot Nothing Then
                    For Each p As MySqlParameter In parameters
                        If p IsNot Nothing Then cmd.Parameters.Add(p)
                    Next
                End If
                Return fn(cmd)
            Finally
                cmd.Parameters.Clear()
            End Try
        End Using
    End Function

    Private Shared Function Llenar(cmd As MySqlCommand) As DataTable
        Dim dt As New DataTable()
        Using da As New MySqlDataAdapter(cmd)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Shared Function ExecuteQuery(sql As String, ParamArray parameters As MySqlParameter()) As DataTable
        Using cn As MySqlConnection = Abrir()
            Return Ejecutar(cn, Nothing, sql, parameters, AddressOf Llenar)
        End Using
    End Function

    Public Shared Function ExecuteQuery(tx As MySqlTransaction, sql As String, ParamArray parameters As MySqlParameter()) As DataTable
        Return Ejecutar(tx.Connection, tx, sql, parameters, AddressOf Llenar)
    End Function

    Public Shared Function ExecuteNonQuery(sql As String, ParamArray parameters As MySqlParameter()) As Integer
        Using cn As MySqlConnection = Abrir()
            Return Ejecutar(cn, Nothing, sql, parameters, Function(cmd) cmd.ExecuteNonQuery())
        End Using
    End Function

    Public Shared Function ExecuteNonQuery(tx As MySqlTransaction, sql As String, ParamArray parameters As MySqlParameter()) As Integer
        Return Ejecutar(tx.Connection, tx, sql, parameters, Function(cmd) cmd.ExecuteNonQuery())
    End Function

    Public Shared Function ExecuteScalar(sql As String, ParamArray parameters As MySqlParameter()) As Object
        Using cn As MySqlConnection = Abrir()
            Return Ejecutar(cn, Nothing, sql, parameters, Function(cmd) cmd.ExecuteScalar())
        End Using
    End Function

    Public Shared Function ExecuteScalar(tx As MySqlTransaction, sql As String, ParamArray parameters As MySqlParameter()) As Object
        Return Ejecutar(tx.Connection, tx, sql, parameters, Function(cmd) cmd.ExecuteScalar())
    End Function

    ''' <summary>Primer valor del resultado convertido a T; Nothing o NULL dan el valor por defecto de T.</summary>
    Public Shared Function GetSingleValue(Of T)(sql As String, ParamArray parameters As MySqlParameter()) As T
        Dim r As Object = ExecuteScalar(sql, parameters)
        If r Is Nothing OrElse IsDBNull(r) Then Return Nothing
        Dim destino As Type = If(Nullable.GetUnderlyingType(GetType(T)), GetType(T))
        Return CType(Convert.ChangeType(r, destino, Globalization.CultureInfo.InvariantCulture), T)
    End Function

    ''' <summary>Abre una conexión propia y empieza una transacción en ella; Commit/Rollback la cierran.</summary>
    Public Shared Function BeginTransaction() As MySqlTransaction
        Dim cn As MySqlConnection = Abrir()
        Try
            Return cn.BeginTransaction()
        Catch
            cn.Dispose()
            Throw
        End Try
    End Function

    Public Shared Sub CommitTransaction(tx As MySqlTransaction)
        If tx Is Nothing Then Return
        Dim cn As MySqlConnection = tx.Connection
        Try
            tx.Commit()
        Finally
            Cerrar(cn, tx)
        End Try
    End Sub

    Public Shared Sub RollbackTransaction(tx As MySqlTransaction)
        If tx Is Nothing Then Return
        Dim cn As MySqlConnection = tx.Connection
        Try
            If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then tx.Rollback()
        Finally
            Cerrar(cn, tx)
        End Try
    End Sub

    Private Shared Sub Cerrar(cn As MySqlConnection, tx As MySqlTransaction)
        Try : tx.Dispose() : Catch : End Try
        If cn IsNot Nothing Then cn.Dispose()
    End Sub

    ''' <summary>Ejecuta el trabajo en una transacción: confirma si termina, revierte y relanza si falla.</summary>
    Public Shared Sub RunInTransaction(trabajo As Action(Of MySqlTransaction))
        RunInTransaction(Of Boolean)(Function(tx)
                                         trabajo(tx)
                                         Return True
                                     End Function)
    End Sub

    Public Shared Function RunInTransaction(Of T)(trabajo As Func(Of MySqlTransaction, T)) As T
        Dim tx As MySqlTransaction = BeginTransaction()
        Dim resultado As T
        Try
            resultado = trabajo(tx)
        Catch
            Try : RollbackTransaction(tx) : Catch : End Try
            Throw
        End Try
        CommitTransaction(tx)
        Return resultado
    End Function

End Class
