' Stand-in for Ionic.Utils.Zip.ZipFile (an old zip library, not served): reads and writes zip archives
' through System.IO.Compression. Read loads the whole archive into memory, so no file stays open;
' AddFile takes the file's bytes when Save writes the archive to the name given to New.
Imports System.Collections.Generic
Imports System.IO
Imports System.IO.Compression

Namespace Ionic.Utils.Zip

    Public Class ZipFile
        Implements IEnumerable(Of ZipEntry), IDisposable

        Private ReadOnly _name As String
        Private ReadOnly _entries As New List(Of ZipEntry)

        ' A new, empty archive that Save writes to fileName.
        Public Sub New(fileName As String)
            _name = fileName
        End Sub

        Public Shared Function Read(zipFileName As String) As ZipFile
            Using fs As New FileStream(zipFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Return Load(fs, zipFileName)
            End Using
        End Function

        Public Shared Function Read(zipStream As Stream) As ZipFile
            Return Load(zipStream, Nothing)
        End Function

        Private Shared Function Load(zipStream As Stream, fileName As String) As ZipFile
            Dim zf As New ZipFile(fileName)
            Using archive As New ZipArchive(zipStream, ZipArchiveMode.Read, True)
                For Each e As ZipArchiveEntry In archive.Entries
                    Dim data As Byte() = New Byte() {}
                    If Not e.FullName.EndsWith("/") Then
                        Using src As Stream = e.Open(), ms As New MemoryStream()
                            src.CopyTo(ms)
                            data = ms.ToArray()
                        End Using
                    End If
                    zf._entries.Add(New ZipEntry(e.FullName, data, Nothing, e.LastWriteTime.DateTime))
                Next
            End Using
            Return zf
        End Function

        ' Adds a file from disk, stored under directoryPathInArchive ("" = the archive root).
        Public Sub AddFile(fileName As String, directoryPathInArchive As String)
            Dim entryName As String = Path.GetFileName(fileName)
            If Not String.IsNullOrEmpty(directoryPathInArchive) Then
                entryName = directoryPathInArchive.Replace("\"c, "/"c).Trim("/"c) & "/" & entryName
            End If
            _entries.Add(New ZipEntry(entryName, Nothing, fileName, File.GetLastWriteTime(fileName)))
        End Sub

        ' Writes the archive to the file name given to New (replacing it).
        Public Sub Save()
            Using fs As New FileStream(_name, FileMode.Create, FileAccess.Write)
                Using archive As New ZipArchive(fs, ZipArchiveMode.Create)
                    For Each entry As ZipEntry In _entries
                        Dim e As ZipArchiveEntry = archive.CreateEntry(entry.FileName, CompressionLevel.Optimal)
                        e.LastWriteTime = entry.LastModified
                        Dim data As Byte() = entry.GetBytes()
                        Using dst As Stream = e.Open()
                            dst.Write(data, 0, data.Length)
                        End Using
                    Next
                End Using
            End Using
        End Sub

        ' Extracts every entry below path, keeping the archive's folders. An existing file is
        ' replaced only when wantOverwrite is True; otherwise the extraction stops with an IOException.
        Public Sub ExtractAll(path As String, wantOverwrite As Boolean)
            For Each entry As ZipEntry In _entries
                entry.Extract(path, wantOverwrite)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ZipEntry) Implements IEnumerable(Of ZipEntry).GetEnumerator
            Return _entries.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _entries.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
