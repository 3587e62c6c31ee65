' Written for part 010 from its callers (Actor3D.Geometry.vb, Actor3DCollection, Geometry3DLeafNode,
' Geometry3DNodeCollection, ReferenceGeometryCollection): the stored geometry items of a 3D reference
' geometry, held in ReferenceGeometryItemCollection (ReferenceGeometryItemCollection.vb).
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace ReferenceGeometry
    Partial Public NotInheritable Class ReferenceGeometry3D
        Implements IUniModelMember

        ''' <summary>What the actors of this geometry link to as their model member (Actor3D.InitActor3D): the geometry its models share.</summary>
        Friend ReadOnly Property UniModelMember As IUniModelMember
            Get
                Return Me
            End Get
        End Property

        Private m_geometryItems As ReferenceGeometryItemCollection

        Friend ReadOnly Property GeometryItems As ReferenceGeometryItemCollection
            Get
                If m_geometryItems Is Nothing Then m_geometryItems = New ReferenceGeometryItemCollection(Me)
                Return m_geometryItems
            End Get
        End Property

        ''' <summary>
        ''' The item a leaf node refers to, Nothing when the key is not in the collection.
        ''' </summary>
        Friend ReadOnly Property Geometry3DItemCollection(key As Geometry3DItemKey) As Geometry3DItem
            Get
                Dim itemKey As New ReferenceGeometryItemKey(key.Value)
                If Not GeometryItems.Contains(itemKey) Then Return Nothing
                Return TryCast(GeometryItems(itemKey), Geometry3DItem)
            End Get
        End Property

        ''' <summary>
        ''' Tells every model using this geometry that the actor's transformation changed (Actor3D
        ''' calls it after setting or clearing its matrix).
        ''' </summary>
        Friend Sub RefreshDependencies(actor As Actor3D)
            For Each m As DataModel.Model In Me.DatamodelReferences
                m.OnActor3DTransformationChanged(actor)
            Next
        End Sub
    End Class

    Partial Friend Class ReferenceGeometryItemCollection

        Friend Function GetItem(key As ReferenceGeometryItemKey) As Geometry3DItemBase
            Return Me(key)
        End Function

        ''' <summary>
        ''' Drops the items of the leaf nodes that usage marked False (the node collection removes
        ''' those nodes) unless a retained leaf node still refers to the same item.
        ''' </summary>
        Friend Sub DoPurge(usage As Dictionary(Of Geometry3DNodeBase, Boolean))
            Dim retained As New HashSet(Of Integer)
            For Each entry In usage
                If entry.Value AndAlso TypeOf entry.Key Is Geometry3DLeafNode Then retained.Add(DirectCast(entry.Key, Geometry3DLeafNode).Geometry3DItemKeyValue)
            Next
            For Each entry In usage
                If Not entry.Value AndAlso TypeOf entry.Key Is Geometry3DLeafNode Then
                    Dim itemKey As Integer = DirectCast(entry.Key, Geometry3DLeafNode).Geometry3DItemKeyValue
                    If Not retained.Contains(itemKey) AndAlso Contains(New ReferenceGeometryItemKey(itemKey)) Then
                        Me(New ReferenceGeometryItemKey(itemKey)).Close()
                        l.Remove(itemKey)
                    End If
                End If
            Next
        End Sub
    End Class
End Namespace
