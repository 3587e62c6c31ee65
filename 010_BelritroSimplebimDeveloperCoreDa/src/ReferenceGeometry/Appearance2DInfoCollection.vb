' Maps 2D geometry nodes to their appearance info and falls back to a default appearance that is
' fixed at construction. Entries are stored under the node key's integer Value and are added or
' replaced only from within the assembly. TryGetNodeAppearance reports whether a node has its own
' entry. GetNodeAppearance builds on it and returns that entry, or the default when there is none.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace ReferenceGeometry
    Public Class Appearance2DInfoCollection

        Private defaultInfo As Appearance2DInfo
        ''' <summary>
        ''' Keyed by the node key's integer Value rather than the key object, so keys with the same
        ''' Value share one entry.
        ''' </summary>
        Private nodeInfos As Dictionary(Of Integer, Appearance2DInfo)

        Friend Sub New(ByVal defaultAppearance As Appearance2DInfo)
            defaultInfo = defaultAppearance
            nodeInfos = New Dictionary(Of Integer, Appearance2DInfo)
        End Sub

        ''' <summary>
        ''' A Value already present is overwritten instead of throwing as Dictionary.Add would.
        ''' </summary>
        Friend Sub addOrReplaceInfo(ByVal nodeKey As Geometry2DNodeKey, ByVal info As Appearance2DInfo)
            If Not nodeInfos.ContainsKey(nodeKey.Value) Then
                nodeInfos.Add(nodeKey.Value, info)
            Else
                nodeInfos(nodeKey.Value) = info
            End If
        End Sub


        ''' <summary>
        ''' Default indexer that yields whether the node has its own entry as a Boolean, not the
        ''' appearance itself.
        ''' </summary>
        Default Public ReadOnly Property Contains(ByVal key As Geometry2DNodeKey) As Boolean
            Get
                Return nodeInfos.ContainsKey(key.Value)
            End Get
        End Property

        Public ReadOnly Property DefaultAppearance() As Appearance2DInfo
            Get
                Return defaultInfo
            End Get
        End Property

        Public Function TryGetNodeAppearance(ByVal key As Geometry2DNodeKey, ByRef appearance As Appearance2DInfo) _
            As Boolean
            Return nodeInfos.TryGetValue(key.Value, appearance)
        End Function

        ''' <summary>
        ''' A node either gets its whole stored entry or the default passed to the constructor,
        ''' which is returned as given, even if that was Nothing.
        ''' </summary>
        Public Function GetNodeAppearance(ByVal key As Geometry2DNodeKey) As Appearance2DInfo
            Dim appearance As Appearance2DInfo = Nothing

            If TryGetNodeAppearance(key, appearance) Then
                Return appearance
            Else
                Return DefaultAppearance
            End If
        End Function

    End Class
End Namespace
