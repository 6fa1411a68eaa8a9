' Builds sequential document numbers for purchase orders and receptions in the form
' PREFIX-yyMM-NNNN. Each function asks the database for the highest trailing number used this year
' and adds one. If that query fails, it falls back to a time-based suffix.
Imports MySql.Data.MySqlClient

Public Class CodeGenerator
    Public Shared Function GenerateOCNumber() As String
        Dim year As String = DateTime.Now.ToString("yy")
        Dim month As String = DateTime.Now.ToString("MM")

        Try
            'correlativo basado en el año actual
            Dim correlativoQuery = "SELECT COALESCE(MAX(CAST(SUBSTRING_INDEX(numero_oc, '-', -1) AS UNSIGNED)), 0) + 1 " &
                                  "FROM tbl_oc_ordenes_compra " &
                                  "WHERE YEAR(fecha_creacion) = YEAR(NOW())"
            ' SUBSTRING_INDEX takes the text after the last '-', so if the highest suffix this
            ' year is 41 the result is 42, and with no rows COALESCE gives 0 + 1 = 1. The count
            ' restarts yearly, not monthly, even though the prefix includes the month.
            Dim correlativo = DatabaseHelper.GetSingleValue(Of Integer)(correlativoQuery, New MySqlParameter() {})

            ' Pads to at least four digits, so 42 becomes "0042" while 12345 keeps five.
            Return $"OC-{year}{month}-{correlativo.ToString().PadLeft(4, "0"c)}"

        Catch ex As Exception
            EventLogHelper.LogError("Error al generar número de OC", ex, Nothing)
            ' The fallback suffix is the current hours, minutes and seconds, so it has six digits
            ' instead of four.
            Return $"OC-{year}{month}-{DateTime.Now:HHmmss}"
        End Try
    End Function
    Public Shared Function GenerarNumeroRecepcion() As String
        Dim year As String = DateTime.Now.ToString("yy")
        Dim month As String = DateTime.Now.ToString("MM")

        Try
            'correlativo basado en el año actual
            Dim correlativoQuery = "SELECT COALESCE(MAX(CAST(SUBSTRING_INDEX(numero_recepcion, '-', -1) AS UNSIGNED)), 0) + 1 " &
                                  "FROM tbl_oc_recepciones " &
                                  "WHERE YEAR(fecha_creacion) = YEAR(NOW())"
            Dim correlativo = DatabaseHelper.GetSingleValue(Of Integer)(correlativoQuery, New MySqlParameter() {})

            Return $"REC-{year}{month}-{correlativo.ToString().PadLeft(4, "0"c)}"

        Catch ex As Exception
            EventLogHelper.LogError("Error al generar número de recepción", ex, Nothing)
            Return $"REC-{year}{month}-{DateTime.Now:HHmmss}"
        End Try
    End Function
End Class
