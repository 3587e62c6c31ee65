Namespace Entities

    ''' <summary>
    ''' An item of NameValueCollections.NameValueCollection, written from that one user,
    ''' which lists, hashes and compares its entities and calls no member of its own on them.
    ''' </summary>
    Friend Class Entity
    End Class

End Namespace
