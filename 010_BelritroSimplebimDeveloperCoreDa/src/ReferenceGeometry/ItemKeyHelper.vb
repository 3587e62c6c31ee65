' Written for part 010 from the calls of the 2D geometry items (Geometry2DItemBase,
' Geometry2DItemCollection): the key counter of the 2D items, shared by all items in the process.
Namespace ReferenceGeometry
    Friend NotInheritable Class ItemKeyHelper

        Private Shared s_lastKey As Integer

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A key of -1 takes the next key; any other key is kept and raises the counter to it, so
        ''' later new keys come after keys read from a stream.
        ''' </summary>
        Friend Shared Function ToKeyValue(keyValue As Integer) As Integer
            SyncLock GetType(ItemKeyHelper)
                If keyValue = -1 Then
                    s_lastKey += 1
                    Return s_lastKey
                End If
                If keyValue > s_lastKey Then s_lastKey = keyValue
                Return keyValue
            End SyncLock
        End Function
    End Class
End Namespace
