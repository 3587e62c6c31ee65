' Builds 3D and 2D leaf nodes under a branch node of the geometry tree, and reuses already
' exported geometry by item key instead of adding the vertices again. Two shared lookups,
' GeometryKeyByItem and ItemKeyByGeometry, are checked before a mesh is added and filled after a
' new mesh leaf is created. A later context with the same item id or matching similar geometry
' therefore produces only a reference leaf. Each leaf is mapped back to its row through the row's
' geometry-node map, offset by ExportFlags2, and 3D leaves get an appearance override when the
' context resolves one. Appearance records are deduplicated in the cube by a key built from their
' four colors.
Imports System.Collections.Concurrent
Imports System.Drawing
Imports [Handles]
Imports AppearanceBindings
Imports ColorMath
Imports Contexts
Imports GridLines
Imports Interop
Imports LineStrips
Imports ResourceStrings
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace GeometryPipeline
    Friend Partial Class GeometryExporter

#Region "Fields"
#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns False only when channels is Nothing; otherwise it sets appearance through the
        ''' ByRef argument and returns True. Each channel array supplies R, G and B at indices 0 to
        ''' 2 and alpha at index 3, so Red(0..3) forms the surface color and Green, Blue and Alpha
        ''' form the diffuse, specular and transmission colors.
        ''' </summary>
        Private Shared Function ResolveAppearance3D(ByVal cube As Cube, ByVal channels As ColorChannels, ByRef appearance As Appearance3D) As Boolean
            If channels Is Nothing Then
                Return False
            End If

            Dim surfaceColor, diffuseColor, specularColor, transmissionColor As Color
            surfaceColor = Color.FromArgb(ColorChannels.ScaleToByte(channels.Red(3)), ColorChannels.ScaleToByte(channels.Red(0)), ColorChannels.ScaleToByte(channels.Red(1)), ColorChannels.ScaleToByte(channels.Red(2)))
            diffuseColor = Color.FromArgb(ColorChannels.ScaleToByte(channels.Green(3)), ColorChannels.ScaleToByte(channels.Green(0)), ColorChannels.ScaleToByte(channels.Green(1)), ColorChannels.ScaleToByte(channels.Green(2)))
            specularColor = Color.FromArgb(ColorChannels.ScaleToByte(channels.Blue(3)), ColorChannels.ScaleToByte(channels.Blue(0)), ColorChannels.ScaleToByte(channels.Blue(1)), ColorChannels.ScaleToByte(channels.Blue(2)))
            transmissionColor = Color.FromArgb(ColorChannels.ScaleToByte(channels.Alpha(3)), ColorChannels.ScaleToByte(channels.Alpha(0)), ColorChannels.ScaleToByte(channels.Alpha(1)), ColorChannels.ScaleToByte(channels.Alpha(2)))
            ' Transparency is built from the unscaled Red(3) value, but the key below sees only
            ' its scaled alpha byte. Two inputs whose Red(3) scales to the same byte therefore
            ' share whichever appearance was added first.
            Dim transparencyValue As New Transparency(channels.Red(3))

            ' Color.ToString() prints the A, R, G and B components of an unnamed color, so channel
            ' sets that scale to identical bytes produce the same key and one shared Appearance3D.
            Dim key As String = surfaceColor.ToString() & diffuseColor.ToString() & specularColor.ToString() & transmissionColor.ToString()

            Dim appearanceInfo As New Appearance3DInfo(surfaceColor, transparencyValue, New ColorOrFactor(diffuseColor), New ColorOrFactor(transmissionColor), Nothing, Nothing, New ColorOrFactor(specularColor), Nothing, Nothing)

            ' When the key already exists, the stored appearance comes back through the ByRef
            ' argument and the freshly built appearanceInfo is discarded.
            If Not cube.Appearances3D.TryGetItem(key, appearance) Then
                appearance = cube.Appearances3D.Add(key, appearanceInfo)
                Return True
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns one of three results: a new leaf carrying mesh data, a leaf that references an
        ''' existing item key, or Nothing when no mesh is exported and no valid key exists.
        ''' isNewGeometry is cleared only on a similar-geometry match; an item-id match leaves the
        ''' caller's value as it was.
        ''' </summary>
        Private Shared Function AddGeometry3DLeaf(ByVal cube As Cube, ByVal row As DataModel.Row, ByVal branchNode As Geometry3DBranchNode, ByVal context As GeometryContext, ByVal appearanceOverride As Appearance3DNodeOverride, ByRef isNewGeometry As Boolean, ByRef appearances As Dictionary(Of Geometry3DNodeKey, Appearance3D)) As Geometry3DLeafNode
            Dim existingKey As Geometry3DItemKey = Nothing
            Dim isShared As Boolean = False
            Dim leafNode As Geometry3DLeafNode = Nothing

            ' An item id of 0 means there is no id, so the item lookup is skipped and only the
            ' similar-geometry lookup can mark the leaf as shared.
            If context.GetItemId().ToInt64() <> 0 AndAlso GeometryKeyByItem.TryGetValue(context.GetItemId(), existingKey) Then
                isShared = True
                context.SetItemKey(existingKey)
            ElseIf context.GetSimilarGeometry() IsNot Nothing AndAlso ItemKeyByGeometry.TryGetValue(context.GetSimilarGeometry(), existingKey) Then
                context.SetItemKey(existingKey)
                isShared = True
                isNewGeometry = False
            End If

            ' Mesh data is written only for unshared geometry. With IsMeshEnabled off, leafNode
            ' stays Nothing, no appearance is stored and the method returns Nothing.
            If context.HasMesh() AndAlso Not isShared Then
                If IsMeshEnabled Then
                    ' The index count divided by 3 gives the triangle count; for example, 36
                    ' indices become 12 triangles.
                    leafNode = branchNode.AddChildLeafNode(context.GetVertices(), context.GetVertexCount(), context.GetNormals(), CType(GetRecordName(context), Int32()), Nothing, context.GetIndexOffset(), context.GetIndexCount() \ 3, context.GetVertexOffset(), context.GetVertexTotal(), 0, IsSurfaceEnabled, context.GetName(), context.GetInstance())

                    leafNode.AABBTransformed = context.GetBoundingBox()

                    ' The row index takes precedence over the item id for the row mapping, and
                    ' when both are 0 the leaf is not mapped. A row index of 7 is stored as
                    ' ExportFlags2 + 7.
                    If context.GetRowIndex() <> 0 Then
                        row.GeometryNodeToRowMap.AddOrReplace(leafNode.Key.Value, ExportFlags2 + context.GetRowIndex())

                    Else
                        If context.GetItemId().ToInt64() <> 0 Then

                            row.GeometryNodeToRowMap.AddOrReplace(leafNode.Key.Value, ExportFlags2 + context.GetItemId().ToInt64())
                        End If
                    End If
                    ' The new key is stored on the context first, because the registrations below
                    ' read it back through GetItemKey().
                    context.SetItemKey(leafNode.Geometry3DItemKey)

                    If context.GetSimilarGeometry() IsNot Nothing Then
                        ' Records the new key under the context's record value so that later
                        ' contexts with matching similar geometry take the reuse branch. TryAdd
                        ' keeps the first key when an entry already exists.
                        ItemKeyByGeometry.TryAdd(CType(GetRawRecordValue(context), SimilarReferenceGeometry), context.GetItemKey())
                    End If
                    ' Registration by item id happens only when GetActorStatus is nonzero;
                    ' otherwise later contexts with the same id export their own mesh.
                    If GetActorStatus(context).ToInt64() <> 0 Then
                        GeometryKeyByItem.TryAdd(context.GetItemId(), context.GetItemKey())
                    End If
                End If

                If leafNode IsNot Nothing AndAlso context.GetTransformation() IsNot Nothing Then
                    leafNode.Transformation = context.GetTransformation().[Get]()
                End If
            Else
                ' This branch covers shared geometry and contexts without a mesh. A leaf is
                ' created only when an item key is valid, whether that key was set by the lookup
                ' above or earlier.
                If context.GetItemKey().IsValid Then
                    leafNode = branchNode.AddChildLeafNode(context.GetItemKey())
                    leafNode.AABBTransformed = context.GetBoundingBox()
                    If context.GetTransformation() IsNot Nothing Then
                        leafNode.Transformation = context.GetTransformation().[Get]()
                    End If
                    If context.GetRowIndex() <> 0 Then
                        SetRowMapping(GetGeometryNodeMap(row), leafNode.Key.Value, CInt(ExportFlags2 + context.GetRowIndex()))
                    Else
                        If context.GetItemId().ToInt64() <> 0 Then
                            row.GeometryNodeToRowMap.AddOrReplace(leafNode.Key.Value, ExportFlags2 + context.GetItemId().ToInt64())
                        End If
                    End If
                End If
            End If

            If leafNode IsNot Nothing Then
                StoreAppearanceOverride(cube, context, leafNode, appearanceOverride, appearances)
            End If

            Return leafNode
        End Function

        ''' <summary>
        ''' appearanceOverride is replaced on every call, while the appearances dictionary keeps the
        ''' first appearance seen for each node key.
        ''' </summary>
        Private Shared Sub StoreAppearanceOverride(ByVal cube As Cube, ByVal context As GeometryContext, ByVal leafNode As Geometry3DLeafNode, ByVal appearanceOverride As Appearance3DNodeOverride, ByVal appearances As Dictionary(Of Geometry3DNodeKey, Appearance3D))
            Dim appearance As Appearance3D = Nothing
            If context.TryGetAppearance(cube, appearance) Then
                appearanceOverride.AddOrReplace(leafNode.Key, appearance)
                If Not appearances.ContainsKey(leafNode.Key) Then
                    appearances.Add(leafNode.Key, appearance)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Bindings with a value add new line geometry: grid line sources become grid-line nodes
        ''' and any other binding is cast to a line strip source. Bindings without a value but with
        ''' a valid item key get a reference leaf, and all other bindings return Nothing.
        ''' </summary>
        Private Shared Function AddGeometry2DLeaf(ByVal cube As Cube, ByVal branchNode As Geometry2DBranchNode, ByVal binding As AppearanceBinding, ByRef appearances As Dictionary(Of Geometry2DNodeKey, Appearance2D)) As Geometry2DLeafNode
            Dim leafNode As Geometry2DLeafNode = Nothing

            If HasValue(binding) Then
                If TypeOf CObj(binding) Is GridLineSource Then
                    Dim gridSource As GridLineSource = DirectCast(CObj(binding), GridLineSource)
                    leafNode = branchNode.AddChildGridLineNode(gridSource.GetPoints(), CType(GetCurrentActor(gridSource), Double()), gridSource.GetVertexCount(), gridSource.GetName(), gridSource.GetInstance())
                Else
                    Dim stripSource As LineStripSource = DirectCast(CObj(binding), LineStripSource)
                    leafNode = branchNode.AddChildLineStripNode(stripSource.GetVertices(), stripSource.GetVertexCount(), stripSource.GetName(), stripSource.GetInstance())
                End If

                ' Storing the new 2D item key on the binding lets later bindings that carry this
                ' key take the reference branch.
                binding.SetItemKey(leafNode.Geometry2DItemKey)

                If leafNode IsNot Nothing Then
                    If binding.GetTransformation() IsNot Nothing Then
                        leafNode.Transformation = binding.GetTransformation().[Get]()
                    End If
                End If
            ElseIf binding.GetItemKey().IsValid Then
                leafNode = CType(AddLeafNode(branchNode, binding.GetItemKey()), Geometry2DLeafNode)
                If binding.GetTransformation() IsNot Nothing Then
                    leafNode.Transformation = binding.GetTransformation().[Get]()
                End If
            End If

            Return leafNode
        End Function

        Private Shared Function IsDisabled() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' When the table carries either of the two identities, the option is set on the caller's
        ''' typeCode; otherwise it is set on the fixed code 36, with 5 in both cases.
        ''' </summary>
        Private Shared Sub ApplyTableIdentity(ByVal table As DataModel.Table, ByVal typeCode As Int32)
            If table.Identities.Contains(StringTable.GetString(2654)) OrElse table.Identities.Contains(StringTable.GetString(2702)) Then
                ListAccessor.SetOption(typeCode, 5)
            Else
                ListAccessor.SetOption(36, 5)
            End If
        End Sub

        ''' <summary>
        ''' Appends every member handle of the instance's aggregate attribute to values without
        ''' clearing the list first. Each member's attribute is set to 0, and the aggregate
        ''' attribute on the instance is then cleared.
        ''' </summary>
        Private Shared Sub ReadHandleValues(ByVal instance As Int64, ByVal values As IList(Of Int64))
            Dim aggregate As Int64 = 0
            Dim count As Int64 = 0
            Dim index As Int64

            If ListAccessor.GetAttribute(instance, StringTable.GetString(2752), 2, aggregate) <> 0 Then
                count = ListAccessor.GetCount(aggregate)
                ' For an empty aggregate, count - 1 is -1, so the loop does not run, but the
                ' attribute is still cleared.
                For index = 0 To count - 1
                    Dim member As Int64 = 0
                    ListAccessor.GetElement(aggregate, index, 6, member)
                    values.Add(member)
                    ListAccessor.SetAttribute(member, StringTable.GetString(2778), 6, 0)
                Next
                ListAccessor.ClearAttribute(instance, StringTable.GetString(2752))
            End If

            ListAccessor.GetAttribute(instance, StringTable.GetString(2752), 2, aggregate)
        End Sub

#End Region

    End Class
End Namespace
