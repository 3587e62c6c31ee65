' Exception that records an expected and an actual version string; the constructor only stores
' both and sets no message.
Namespace Serialization

    Public Class CubeStreamVersionException
        Inherits Exception


        Sub New(expectedVersion As String, actualVersion As String)
            Me.ExpectedVersion = expectedVersion
            Me.ActualVersion = actualVersion
        End Sub

        Public ReadOnly Property ExpectedVersion As String
        Public ReadOnly Property ActualVersion As String
    End Class

End Namespace
