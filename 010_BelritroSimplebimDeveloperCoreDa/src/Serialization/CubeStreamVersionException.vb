' Exception carrying the expected and actual version strings when a stream's version does not
' match; no message is passed to the base Exception.
Namespace Serialization
Public Class CubeStreamVersionException
    Inherits Exception
#Region "Private Variables"
    Private _res As String
    Private _exp As String
#End Region
#Region "Public Properties"
    Public ReadOnly Property ActualVersion() As String
        Get
            Return Me._res
        End Get
    End Property

    Public ReadOnly Property ExpectedVersion() As String
        Get
            Return Me._exp
        End Get
    End Property

#End Region
#Region "Constructor"

    ''' <summary>
    ''' Argument order is expected first, then actual.
    ''' </summary>
    Public Sub New(expectedValue As String, actualValue As String)
        Me._exp = expectedValue
        Me._res = actualValue
    End Sub
#End Region
End Class
End Namespace
