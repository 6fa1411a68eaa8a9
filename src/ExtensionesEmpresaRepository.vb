' Reads and writes rows of tbl_extensiones_empresa, where each row pairs a company id and an
' Extension name with a Contenido text. Every method is shared and runs parameterized commands on
' the shared connection BDTools.cnMySQL, which it neither opens nor closes. ExecuteNonQuery and
' ExecuteScalar need that connection already open. Errors are shown in a message box and
' swallowed, not thrown, and GetValor swallows them without showing anything.
Imports MySql.Data.MySqlClient
Imports System.Data

Public Class ExtensionesEmpresaRepository

    ''' <summary>
    ''' Retorna todas las extensiones de una empresa como DataTable [Extension, Contenido].
    ''' </summary>
    Public Shared Function GetByEmpresa(empresaId As String) As DataTable
        ' Created before the Try so that a failure still returns an empty table instead of
        ' Nothing.
        Dim dt As New DataTable()
        Try
            ' The id column holds the company id, and the rows come back sorted by Extension name.
            Dim sql = "SELECT Extension, Contenido FROM tbl_extensiones_empresa WHERE id = @id ORDER BY Extension"
            Using cmd As New MySqlCommand(sql, BDTools.cnMySQL)
                cmd.Parameters.AddWithValue("@id", empresaId)
                Using da As New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        Catch ex As Exception
            ' The error is only displayed. The caller still gets dt, so a failure looks much like
            ' a company with no extensions.
            MessageBox.Show("Error al cargar extensiones: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Inserta o actualiza una extensión (PK: id + Extension).
    ''' </summary>
    Public Shared Function Upsert(empresaId As String, extension As String, contenido As String) As Boolean
        Try
            ' ON DUPLICATE KEY depends on the (id, Extension) key. An existing pair only has its
            ' Contenido replaced, and a new pair is inserted.
            Dim sql = "INSERT INTO tbl_extensiones_empresa (id, Extension, Contenido) " &
                      "VALUES (@id, @ext, @cont) " &
                      "ON DUPLICATE KEY UPDATE Contenido = VALUES(Contenido)"
            Using cmd As New MySqlCommand(sql, BDTools.cnMySQL)
                cmd.Parameters.AddWithValue("@id", empresaId)
                cmd.Parameters.AddWithValue("@ext", extension)
                ' Nothing becomes an empty string, so this method never stores Contenido as NULL.
                cmd.Parameters.AddWithValue("@cont", If(contenido, ""))
                cmd.ExecuteNonQuery()
            End Using
            ' True only means no exception was raised. It does not say whether a row was inserted
            ' or updated.
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al guardar extensión """ & extension & """: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Elimina una extensión específica de una empresa.
    ''' </summary>
    Public Shared Sub Delete(empresaId As String, extension As String)
        Try
            ' Deleting a pair that does not exist affects zero rows and raises no error.
            Dim sql = "DELETE FROM tbl_extensiones_empresa WHERE id = @id AND Extension = @ext"
            Using cmd As New MySqlCommand(sql, BDTools.cnMySQL)
                cmd.Parameters.AddWithValue("@id", empresaId)
                cmd.Parameters.AddWithValue("@ext", extension)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al eliminar extensión: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Elimina TODAS las extensiones de una empresa (útil antes de re-insertar).
    ''' </summary>
    Public Shared Sub DeleteAll(empresaId As String)
        Try
            ' Removes every extension row for the company. An id with no rows is a no-op.
            Dim sql = "DELETE FROM tbl_extensiones_empresa WHERE id = @id"
            Using cmd As New MySqlCommand(sql, BDTools.cnMySQL)
                cmd.Parameters.AddWithValue("@id", empresaId)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al eliminar extensiones: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Obtiene el Contenido de una extensión específica, o Nothing si no existe.
    ''' </summary>
    Public Shared Function GetValor(empresaId As String, extension As String) As String
        ' Any exception is swallowed silently, so a failed query returns Nothing, just like a
        ' missing row.
        Try
            Dim sql = "SELECT Contenido FROM tbl_extensiones_empresa WHERE id = @id AND Extension = @ext LIMIT 1"
            Using cmd As New MySqlCommand(sql, BDTools.cnMySQL)
                cmd.Parameters.AddWithValue("@id", empresaId)
                cmd.Parameters.AddWithValue("@ext", extension)
                ' ExecuteScalar gives Nothing when no row matches and DBNull when Contenido is
                ' NULL. Both cases end in Nothing.
                Dim res = cmd.ExecuteScalar()
                If res IsNot Nothing AndAlso Not res Is DBNull.Value Then
                    Return res.ToString()
                End If
            End Using
        Catch
        End Try
        Return Nothing
    End Function

End Class
