' LeerCDR runs SunatCdrExtractor.ExtraerCDRs with an empty argument and reports any exception in a
' message box. LeerTicket writes one row to tbl_logsunverificador for each summary document that
' XmlResumenExtractor finds. Each text value is escaped through EscaparSql before it goes into the
' SQL string.
Imports System.IO
Imports System.Net.Http
Imports MySql.Data.MySqlClient

Module fn_readCDR_cpe
    Public Function LeerCDR()
        ' Crear una instancia de la clase SunatCdrExtractor
        Dim extractor As New SunatCdrExtractor()

        Try
            ' Llamar al método ExtraerCDRs
            Dim cdrs As Dictionary(Of String, String) = extractor.ExtraerCDRs("")
        Catch ex As Exception
            MessageBox.Show($"Error: {ex.Message}")
        End Try
    End Function

    Public Function LeerTicket()
        Dim extractor As New XmlResumenExtractor()

        Dim resumenes As List(Of DocumentoResumen) = extractor.BuscarResúmenes(Nothing)

        For Each r In resumenes
            Dim t As String = EscaparSql(r.TipoDocumento)
            ' Only the last three characters of the series are stored, so "B001" becomes "001".
            Dim s As String = EscaparSql(Right(r.Serie, 3))
            Dim c As String = EscaparSql(r.Correlativo)
            Dim doc As String = EscaparSql(Path.GetFileNameWithoutExtension(r.FileName))
            ' A missing or empty ticket is stored as "0".
            Dim ticket As String = EscaparSql(CStr(If(String.IsNullOrEmpty(r.Ticket), 0, Convert.ToString(r.Ticket))))

            ' When the insert collides with an existing key, only doc_envio and ticket are
            ' refreshed, so rerunning for the same document updates the row in place.
            BDTools.UpdateRegistrosS($"
                            INSERT INTO tbl_logsunverificador (origen, tip, serie, documento, doc_envio, ticket) 
                            VALUES ('OK', '{t}', '{s}', '{c}', '{doc}','{ticket}')
                            ON DUPLICATE KEY UPDATE doc_envio='{doc}', ticket='{ticket}'")
        Next

    End Function

    ' Escapa un valor para incluirlo dentro de comillas en una sentencia SQL
    Private Function EscaparSql(valor As String) As String
        ' Nothing becomes an empty string before escaping, so missing fields end up as ''.
        Return MySqlHelper.EscapeString(If(valor, ""))
    End Function

End Module
