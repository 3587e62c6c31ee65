Namespace Serialization

    ''' <summary>
    ''' Marks an unreadable cube stream; it adds no members to Exception.
    ''' </summary>
    Partial Public Class CubeStreamParseException
        Inherits Exception

    End Class


End Namespace
