' Written for part 010 from the calls of the 3D node readers (Geometry3DNodeCollection.DoReadNodes,
' Geometry3DBranchNode.SetPaired3DContent, Appearance3DNodeOverride): the stored-to-new node key
' pairs of nodes read into this cube under fresh keys.
Partial Public NotInheritable Class Cube

    Private m_nodeKeyMap As Dictionary(Of Integer, Integer)

    Friend Sub AddNodeKeyMapping(storedKey As Integer, newKey As Integer)
        If m_nodeKeyMap Is Nothing Then m_nodeKeyMap = New Dictionary(Of Integer, Integer)
        m_nodeKeyMap(storedKey) = newKey
    End Sub

    ''' <summary>
    ''' The new key of a node read under a fresh key; a key read as stored is returned unchanged.
    ''' </summary>
    Friend Function TranslateNodeKey(storedKey As Integer) As Integer
        Dim newKey As Integer
        If m_nodeKeyMap IsNot Nothing AndAlso m_nodeKeyMap.TryGetValue(storedKey, newKey) Then Return newKey
        Return storedKey
    End Function

End Class
