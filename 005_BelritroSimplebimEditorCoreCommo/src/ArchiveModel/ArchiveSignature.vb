' Describes a signed archive: who signed it, the signature text, and which application and version
' produced it, plus archive-level details. The constructor fixes the four identity values for the
' object's lifetime. The encryption flag, archive version, backward-compatible archive version and
' timestamp are filled in afterwards through Friend setters, so only code in the same assembly can
' change them. Other callers see every value through read-only properties.
Imports System.IO.Compression

Namespace ArchiveModel
Public Class ArchiveSignature

    Private ReadOnly _signer As String
    Private ReadOnly _signature As String
    ''' <summary>
    ''' Unlike the fields above it, this one is not ReadOnly, and it stays False until
    ''' SetIsPasswordEncrypted runs.
    ''' </summary>
    Private _isPasswordEncrypted As Boolean
    Private ReadOnly _application As String
    Private ReadOnly _applicationVersion As Developer.Core.Version
    ''' <summary>
    ''' These three stay at their defaults (0, 0 and Date.MinValue) until their Friend setters are
    ''' called.
    ''' </summary>
    Private _archiveVersion As Integer
    Private _backwardCompatibleArchiveVersion As Integer
    Private _archiveTimestamp As Date

    ''' <summary>
    ''' No argument is checked, so Nothing is stored and returned as given.
    ''' </summary>
    Public Sub New(signer As String,
                   signature As String,
                   application As String,
                   applicationVersion As Developer.Core.Version)

        _signer = signer
        _signature = signature
        _application = application
        _applicationVersion = applicationVersion
    End Sub

    Public ReadOnly Property Signer As String
        Get
            Return _signer
        End Get
    End Property

    Public ReadOnly Property Signature As String
        Get
            Return _signature
        End Get
    End Property

    Friend Sub SetIsPasswordEncrypted(value As Boolean)
        _isPasswordEncrypted = value
    End Sub

    Public ReadOnly Property IsPasswordEncrypted As Boolean
        Get
            Return _isPasswordEncrypted
        End Get
    End Property

    Public ReadOnly Property Application As String
        Get
            Return _application
        End Get
    End Property

    Public ReadOnly Property ApplicationVersion As Developer.Core.Version
        Get
            Return _applicationVersion
        End Get
    End Property

    Friend Sub SetArchiveVersion(value As Integer)
        _archiveVersion = value
    End Sub

    Public ReadOnly Property ArchiveVersion As Integer
        Get
            Return _archiveVersion
        End Get
    End Property

    Friend Sub SetBackwardCompatibleArchiveVersion(value As Integer)
        _backwardCompatibleArchiveVersion = value
    End Sub

    Public ReadOnly Property BackwardCompatibleArchiveVersion As Integer
        Get
            Return _backwardCompatibleArchiveVersion
        End Get
    End Property

    Friend Sub SetArchiveTimestamp(value As Date)
        _archiveTimestamp = value
    End Sub

    Public ReadOnly Property ArchiveTimestamp As Date
        Get
            Return _archiveTimestamp
        End Get
    End Property
End Class
End Namespace
