' Stand-in for Ionic.Utils.Zip.ZipEntry (an old zip library, not served): one file of a ZipFile,
' held in memory when read from an archive, or taken from disk when added with AddFile.
Imports System.IO

Namespace Ionic.Utils.Zip

    Public Class ZipEntry

        Friend ReadOnly FileName As String
        Friend ReadOnly LastModified As DateTime
        Private ReadOnly _data As Byte()
        Private ReadOnly _sourceFile As String

        Friend Sub New(fileName As String, data As Byte(), sourceFile As String, lastModified As DateTime)
            Me.FileName = fileName
            _data = data
            _sourceFile = sourceFile
            Me.LastModified = lastModified
        End Sub

        Friend Function GetBytes() As Byte()
            If _data IsNot Nothing Then Return _data
            Return File.ReadAllBytes(_sourceFile)
        End Function

        ' Writes the entry's uncompressed content to the given stream.
        Public Sub Extract(s As Stream)
            Dim data As Byte() = GetBytes()
            s.Write(data, 0, data.Length)
        End Sub

        Friend Sub Extract(baseDirectory As String, wantOverwrite As Boolean)
            Dim target As String = Path.Combine(baseDirectory, FileName.Replace("/"c, Path.DirectorySeparatorChar))
            If FileName.EndsWith("/") Then
                Directory.CreateDirectory(target)
                Return
            End If
            Dim folder As String = Path.GetDirectoryName(target)
            If Not String.IsNullOrEmpty(folder) Then Directory.CreateDirectory(folder)
            If File.Exists(target) AndAlso Not wantOverwrite Then
                Throw New IOException("The file " & target & " already exists.")
            End If
            File.WriteAllBytes(target, GetBytes())
            File.SetLastWriteTime(target, LastModified)
        End Sub

    End Class

End Namespace
