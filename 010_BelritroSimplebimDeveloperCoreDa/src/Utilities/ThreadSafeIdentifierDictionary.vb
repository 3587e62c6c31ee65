' Written from its one caller (Cube.Constructors.vb: the cube's model GUIDs, "DataModelIds"), which only creates it:
' a thread-safe map of model GUID to model id.
Namespace Utilities

    Friend Class ThreadSafeIdentifierDictionary
        Inherits Concurrent.ConcurrentDictionary(Of Guid, Integer)
    End Class

End Namespace
