' Stand-in for the public single-file zip library ZipStorer, which no package registry serves: the
' members the importers and the exporter call, handing on to System.IO.Compression. The archive
' comment given to Create is not written (ZipArchive on .NET Framework has none).
Imports System.Collections.Generic
Imports System.IO
Imports System.IO.Compression

Public Class ZipStorer
    Implements IDisposable

    Public Enum Compression As UShort
        Store = 0
        Deflate = 8
    End Enum

    Public Structure ZipFileEntry
        Public FilenameInZip As String
        Public FileSize As Long
        Public CompressedSize As Long
    End Structure

    Private ReadOnly _archive As ZipArchive

    Private Sub New(ByVal archive As ZipArchive)
        _archive = archive
    End Sub

    Public Shared Function Open(ByVal filename As String, ByVal access As FileAccess) As ZipStorer
        Dim mode As ZipArchiveMode = If(access = FileAccess.Read, ZipArchiveMode.Read, ZipArchiveMode.Update)
        Return New ZipStorer(New ZipArchive(New FileStream(filename, FileMode.Open, access, FileShare.Read), mode))
    End Function

    Public Shared Function Create(ByVal filename As String, ByVal comment As String) As ZipStorer
        Return New ZipStorer(New ZipArchive(New FileStream(filename, FileMode.Create, FileAccess.ReadWrite), ZipArchiveMode.Create))
    End Function

    Public Function ReadCentralDir() As List(Of ZipFileEntry)
        Dim result As New List(Of ZipFileEntry)
        For Each entry As ZipArchiveEntry In _archive.Entries
            result.Add(New ZipFileEntry With {.FilenameInZip = entry.FullName, .FileSize = entry.Length, .CompressedSize = entry.CompressedLength})
        Next
        Return result
    End Function

    Public Function ExtractFile(ByVal zfe As ZipFileEntry, ByVal filename As String) As Boolean
        Dim entry As ZipArchiveEntry = _archive.GetEntry(zfe.FilenameInZip)
        If entry Is Nothing Then Return False
        Using source As Stream = entry.Open(), target As Stream = File.Create(filename)
            source.CopyTo(target)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' The comment argument is ignored here, while ZipStorer itself stores it with the entry in the
    ''' central directory.
    ''' </summary>
    Public Sub AddFile(ByVal method As Compression, ByVal pathname As String, ByVal filenameInZip As String, ByVal comment As String)
        Dim level As CompressionLevel = If(method = Compression.Store, CompressionLevel.NoCompression, CompressionLevel.Optimal)
        Using source As Stream = File.OpenRead(pathname), target As Stream = _archive.CreateEntry(filenameInZip, level).Open()
            source.CopyTo(target)
        End Using
    End Sub

    Public Sub Close()
        _archive.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class
