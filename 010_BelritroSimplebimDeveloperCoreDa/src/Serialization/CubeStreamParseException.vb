' Signals a failure to parse a serialized stream with a fixed resource message, optionally
' wrapping the underlying exception.
Imports System
Namespace Serialization
Public Class CubeStreamParseException
    Inherits Exception
    Public Sub New()
        MyBase.New(My.Resources.StreamParseException)
    End Sub

    Public Sub New(ByVal innerException As Exception)
        MyBase.New(My.Resources.StreamParseException, innerException)
    End Sub

End Class
End Namespace
