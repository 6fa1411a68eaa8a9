Imports MySql.Data.MySqlClient

''' <summary>
''' Arma los MySqlParameter de las consultas de DatabaseHelper. Nothing (o un Nullable sin
''' valor) se envía como NULL.
''' </summary>
Public NotInheritable Class MySqlParameterHelper

    ''' <summary>
    ''' The private constructor stops anyone from creating an instance, so only the shared factory
    ''' methods can be used.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Turns Nothing into DBNull.Value, because the provider needs DBNull to send SQL NULL.
    ''' </summary>
    Private Shared Function Valor(value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        Return value
    End Function

    ''' <summary>
    ''' When no dbType is given, the provider works out the type from the value. The typed helpers
    ''' below always pass a type.
    ''' </summary>
    Public Shared Function CreateParameter(name As String, value As Object, Optional dbType As MySqlDbType? = Nothing) As MySqlParameter
        Dim p As New MySqlParameter(name, Valor(value))
        If dbType.HasValue Then p.MySqlDbType = dbType.Value
        Return p
    End Function

    ''' <summary>
    ''' Any object is accepted, and it is sent typed as VarChar.
    ''' </summary>
    Public Shared Function CreateStringParameter(name As String, value As Object) As MySqlParameter
        Return CreateParameter(name, value, MySqlDbType.VarChar)
    End Function

    Public Shared Function CreateIntParameter(name As String, value As Integer?) As MySqlParameter
        ' CObj gives the If expression the type Object, so an empty Nullable stays Nothing and
        ' becomes NULL. Without it, the result would be typed Integer and become 0.
        Return CreateParameter(name, If(value.HasValue, CObj(value.Value), Nothing), MySqlDbType.Int32)
    End Function

    Public Shared Function CreateDecimalParameter(name As String, value As Decimal?) As MySqlParameter
        Return CreateParameter(name, If(value.HasValue, CObj(value.Value), Nothing), MySqlDbType.Decimal)
    End Function

    Public Shared Function CreateDateParameter(name As String, value As Date?) As MySqlParameter
        ' Only the date part is sent, so any time of day is dropped.
        Return CreateParameter(name, If(value.HasValue, CObj(value.Value.Date), Nothing), MySqlDbType.Date)
    End Function

    Public Shared Function CreateDateTimeParameter(name As String, value As Date?) As MySqlParameter
        Return CreateParameter(name, If(value.HasValue, CObj(value.Value), Nothing), MySqlDbType.DateTime)
    End Function

    Public Shared Function CreateBoolParameter(name As String, value As Boolean?) As MySqlParameter
        ' True becomes 1 and False becomes 0, sent as Int16; an empty Nullable becomes NULL.
        Return CreateParameter(name, If(value.HasValue, CObj(If(value.Value, 1, 0)), Nothing), MySqlDbType.Int16)
    End Function

End Class
