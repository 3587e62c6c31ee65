' Wraps a single entry of a System.IO.Compression zip archive. Callers see only its name, while
' code in the same assembly can reach the underlying zip entry through ZipEntry.
Namespace ArchiveModel
    Public Class ArchiveEntry

#Region "PROPERTIES"
        Private _zipEntry As System.IO.Compression.ZipArchiveEntry

        Friend Sub New(zipEntry As System.IO.Compression.ZipArchiveEntry)
            _zipEntry = zipEntry
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _zipEntry.Name
            End Get
        End Property

        Friend ReadOnly Property ZipEntry As System.IO.Compression.ZipArchiveEntry
            Get
                Return _zipEntry
            End Get
        End Property

#End Region

    End Class
End Namespace
