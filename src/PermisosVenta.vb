Imports MySql.Data.MySqlClient

''' <summary>
''' Decides whether a seller may use a document type or a terminal's series. Managers, a blank
''' seller id and sellers with no rows in the relevant permission table are allowed everything;
''' otherwise the exact seller and value pair must exist.
''' </summary>
Public Module PermisosVenta

    Private Function Esc(ByVal s As String) As String
        Return If(s, "").Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' For example, seller V1 with rows for 01 and 03 may use 03 but not 07, while a seller with no
    ''' rows may use any type. TryParse leaves a count at 0 on non-numeric results, which for total
    ''' means allowed.
    ''' </summary>
    Public Function PuedeUsarTipo(ByVal idVendedor As String, ByVal tipdoc As String) As Boolean
        If AcesoGerente() Then Return True
        If String.IsNullOrWhiteSpace(idVendedor) Then Return True

        Dim total As Integer = 0
        Integer.TryParse(Conexion.BuscarDato(
            "SELECT COUNT(*) FROM tbl_permiso_tipodoc WHERE id_vendedor='" & Esc(idVendedor) & "'", 0), total)
        If total = 0 Then Return True

        Dim tiene As Integer = 0
        Integer.TryParse(Conexion.BuscarDato(
            "SELECT COUNT(*) FROM tbl_permiso_tipodoc " &
            "WHERE id_vendedor='" & Esc(idVendedor) & "' AND tipdoc='" & Esc(tipdoc) & "'", 0), tiene)
        Return tiene > 0
    End Function

    Public Function PuedeUsarSerie(ByVal idVendedor As String, ByVal idTerminal As Integer) As Boolean
        If AcesoGerente() Then Return True
        If String.IsNullOrWhiteSpace(idVendedor) Then Return True

        Dim total As Integer = 0
        Integer.TryParse(Conexion.BuscarDato(
            "SELECT COUNT(*) FROM tbl_permiso_serie WHERE id_vendedor='" & Esc(idVendedor) & "'", 0), total)
        If total = 0 Then Return True

        Dim tiene As Integer = 0
        Integer.TryParse(Conexion.BuscarDato(
            "SELECT COUNT(*) FROM tbl_permiso_serie " &
            "WHERE id_vendedor='" & Esc(idVendedor) & "' AND id_terminal=" & idTerminal, 0), tiene)
        Return tiene > 0
    End Function

End Module
