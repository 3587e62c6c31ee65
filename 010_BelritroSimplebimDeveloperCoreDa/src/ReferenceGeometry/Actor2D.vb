Option Strict On : Option Explicit On

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Namespace ReferenceGeometry
    Public Class Actor2D
        Inherits ActorBase

#Region "Public Members"

        ''' <summary>
        ''' The actor's key.
        ''' </summary>
        Public ReadOnly Property Key As Actor2DKey
            Get
                ' A new key object is built from the stored integer on each call.
                Return New Actor2DKey(actor2dKeyValue)
            End Get
        End Property

        Friend ReadOnly Property Key2Value As Integer
            Get
                Return actor2dKeyValue
            End Get
        End Property
        Private actor2dKeyValue As Integer

        ''' <summary>
        ''' The <see cref="ReferenceGeometry2D.ReferenceGeometry2D">ReferenceGeometry2D</see>
        ''' this Actor2D is part of.
        ''' </summary>
        Public ReadOnly Property ParentReferenceGeometry As ReferenceGeometry2D
            Get
                Return actor2dParentCollection.Parent
            End Get
        End Property

        ''' <summary>
        ''' The top node of this actor.
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property TopNode() As Geometry2DNodeBase
            Get
                Return actor2dTopNode
            End Get
        End Property
        Private actor2dTopNode As Geometry2DNodeBase

        ''' <summary>
        ''' Returns the entire Geometry2DNodeBase
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property GeometryNode() As Geometry2DNodeBase
            Get
                Return GetGeometryNode()
            End Get
        End Property

        ''' <summary>
        ''' Returns the key of the top node of all <see cref="ReferenceGeometry2D.ReferenceGeometry2D">ReferenceGeometry2D</see> nodes
        ''' that are containing the geometry which belongs to this actor.
        ''' </summary>
        Public ReadOnly Property GeometryNodeKey() As Geometry2DNodeKey
            Get
                Dim geometryNodeKey2D As Geometry2DNodeKey
                Dim geometryNode2D As Geometry2DNodeBase
                geometryNode2D = GetGeometryNode()
                If (geometryNode2D Is Nothing) Then
                    ' Key value 0 is returned when the actor has no resolvable geometry node, for
                    ' example an empty branch or a freed actor.
                    geometryNodeKey2D = New Geometry2DNodeKey(0)
                Else
                    geometryNodeKey2D = geometryNode2D.Key
                End If
                Return geometryNodeKey2D
            End Get
        End Property

        ''' <summary>
        ''' Resolves the node that actually holds this actor's geometry. For a branch top node it is
        ''' the first child, or Nothing if the branch is empty. For a leaf it is the top node
        ''' itself. Any other node type, or no top node, gives Nothing.
        ''' </summary>
        Private Function GetGeometryNode() As Geometry2DNodeBase
            Dim resultNode As Geometry2DNodeBase = Nothing
            Dim branchNode As Geometry2DBranchNode
            Dim firstNode As Geometry2DNodeBase
            If (actor2dTopNode IsNot Nothing) Then

                If (TypeOf actor2dTopNode Is Geometry2DBranchNode) Then
                    branchNode = CType(actor2dTopNode, Geometry2DBranchNode)
                    If (branchNode.Count > 0) Then
                        firstNode = branchNode.First
                        resultNode = firstNode
                    End If
                ElseIf (TypeOf actor2dTopNode Is Geometry2DLeafNode) Then
                    resultNode = actor2dTopNode
                Else
                    resultNode = Nothing
                End If
            End If
            GetGeometryNode = resultNode
        End Function

        ''' <summary>
        ''' True if this actor is referenced by at least in one row of a model.
        ''' </summary>
        Public ReadOnly Property IsReferencedByRows As Boolean
            Get
                ' Stops at the first model that contains the actor. Use RowReferenceCount when the
                ' number of rows matters.
                For Each currentModel As Model In ParentReferenceGeometry.DatamodelReferences
                    If (currentModel.GetRowsReferencingActor2D(Key).Count > 0) Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns how many row are referencing this actor
        ''' </summary>
        Public ReadOnly Property RowReferenceCount As Integer
            Get
                Dim count As Integer
                For Each model0 As Model In ParentReferenceGeometry.DatamodelReferences
                    ' Models that do not contain the actor are skipped before their rows are
                    ' fetched. Counts from all models are summed, so 2 rows in one model and 3 in
                    ' another give 5.
                    If (model0.GetRowsReferencingActor2D(Key).Count > 0) Then
                        count += model0.GetRowsReferencingActor2D(Key).Count
                    End If
                Next
                RowReferenceCount = count
            End Get
        End Property

        ''' <summary>
        ''' True if actor has a transformation
        ''' </summary>
        Public ReadOnly Property HasTransformation As Boolean
            Get
                Return TopNode.HasTransformation
            End Get
        End Property

        ''' <summary>
        ''' The transformation matrix. Null, if actor had no transformation.
        ''' </summary>
        Public Overrides ReadOnly Property TransformationMatrix As Double()
            Get
                ' Pass top node transformation, since leaf node in branch node actor has no transformation
                Return actor2dTopNode.Transformation
            End Get
        End Property

        ''' <summary>
        ''' Sets the transformation and sets the 2D-geometry dirty
        ''' </summary>
        ''' <param name="matrix"></param>
        Public Overrides Sub SetTransformationMatrix(ByVal matrix As Double())
            If (matrix Is Nothing) Then
                '  Clearing transformation
                ClearTransformation()

            Else
                ' The matrix must have 16 values, a 4x4 layout, even for 2D geometry. A Nothing
                ' matrix is not rejected; it clears the transformation instead.
                If (matrix.Length <> 16) Then
                    Throw New ArgumentException(String.Format("Invalid transformation matrix length {0}.", matrix.Length))
                End If
                ' The cached transformed box is dropped after the new matrix is stored, so it no
                ' longer reflects the old transformation. The parent is then marked dirty through
                ' the cached reference set in InitActor2D.
                actor2dTopNode.Transformation = matrix
                ' Set geometry dirty
                actor2dTopNode.AABBTransformed = Nothing
                ' Tell parent it is dirty
                actor2dParentReferenceGeometry.SetDirty(Me)
            End If
        End Sub

        ''' <summary>
        ''' Clears the transformation matrix and geometry dirty
        ''' </summary>
        Public Overrides Sub ClearTransformation()
            ' Clear top node transformation
            actor2dTopNode.Transformation = Nothing

            ' Set geometry dirty
            actor2dTopNode.AABBTransformed = Nothing
            ' Tell parent it is dirty
            actor2dParentReferenceGeometry.SetDirty(Me)
        End Sub

        Public Overrides ReadOnly Property AABB As AxisAlignedBoundingBox
            Get
                Dim aabb_ As AxisAlignedBoundingBox = Nothing
                ' Unlike GetGeometryNode, a branch yields a box only when it has exactly one
                ' child. A branch with several children gives Nothing here rather than the first
                ' child's box.
                If (TypeOf actor2dTopNode Is Geometry2DBranchNode) Then
                    If (CType(actor2dTopNode, Geometry2DBranchNode)).Count = 1 Then
                        aabb_ = CType(actor2dTopNode, Geometry2DBranchNode).First.AABB
                    End If
                ElseIf (TypeOf actor2dTopNode Is Geometry2DLeafNode) Then
                    aabb_ = actor2dTopNode.AABB
                Else
                    aabb_ = Nothing
                End If
                AABB = aabb_
            End Get
        End Property

        Public Overrides ReadOnly Property AABBTransformed As AxisAlignedBoundingBox
            Get
                Return actor2dTopNode.AABBTransformed
            End Get
        End Property

        Public Overrides ReadOnly Property AABBArray As Double()
            Get
                Return actor2dTopNode.ResolvedAABB.GetAABBArray()
            End Get
        End Property

        Public Overrides ReadOnly Property AABBArrayTransformed As Double()
            Get
                Dim transformedBox As AxisAlignedBoundingBox = actor2dTopNode.AABBTransformed
                ' Layout is XMin, YMin, ZMin, XMax, YMax, ZMax.
                Return New Double() {transformedBox.XMin, transformedBox.YMin, transformedBox.ZMin, transformedBox.XMax, _
                                     transformedBox.YMax, transformedBox.ZMax}
            End Get
        End Property

        Public Overrides Function GetAABBTransformed(transformMatrix As Math.[Double].Matrix4) As AxisAlignedBoundingBox
            Return actor2dTopNode.GetAABBTransformed(transformMatrix)
        End Function

        Friend Sub WriteDataToStream(ByVal sectionWriter As StreamSectionWriter)
            ' Writes two integers, the actor key then the top node key. Changing this order
            ' changes the stream layout. It needs a live top node, so it fails after FreeActor2D.
            sectionWriter.WriteInt32(actor2dKeyValue)
            sectionWriter.WriteInt32(actor2dTopNode.KeyValue)
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return actor2dIsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The geometry of this actor is freed. The actor is deleted.
        ''' </summary>
        Friend Sub FreeActor2D()
            ' All links are dropped, so members that use the parent or the top node fail after
            ' this call. IsDisposed reports true from here on.
            actor2dParentCollection = Nothing
            actor2dParentReferenceGeometry = Nothing
            actor2dTopNode = Nothing
            actor2dIsDisposed = True
        End Sub

#End Region    ' Public Members

#Region "Private Members"

        Private actor2dParentCollection As Actor2DCollection
        Private actor2dParentReferenceGeometry As ReferenceGeometry2D
        Private actor2dIsDisposed As Boolean

#End Region    ' Private Members

#Region "Constructors"

        ' Written for part 010 from Actor2DCollection's calls (the first commit holds none); as
        ' Actor3D's, they start through InitActor2D.

        ''' <summary>
        ''' An actor without geometry, bound to the collection but not stored in it: its top node is
        ''' a new empty branch, which its callers add their nodes to.
        ''' </summary>
        Friend Sub New(ByVal parent As Actor2DCollection)
            Me.InitActor2D(parent, -1)
            actor2dTopNode = actor2dParentReferenceGeometry.Nodes.AddBranch()
        End Sub

        ''' <summary>
        ''' Reads what WriteDataToStream writes after the actor key: the top node key. When the nodes
        ''' were read under new keys (nodesRenamed), the key is translated through the cube's node
        ''' key pairs.
        ''' </summary>
        Friend Sub New(ByVal parent As Actor2DCollection, ByVal keyValue As Integer, ByVal reader As StreamSectionReader, ByVal nodesRenamed As Boolean, ByVal cube As Cube)
            Me.InitActor2D(parent, keyValue)
            Dim nodeKey As Integer = reader.ReadInt32()
            If nodesRenamed Then nodeKey = cube.TranslateNodeKey(nodeKey)
            actor2dTopNode = actor2dParentReferenceGeometry.Nodes(nodeKey)
        End Sub

#End Region

#Region "Helper Methods"

        Private Overloads Sub InitActor2D(ByVal actors2D As Actor2DCollection, ByVal keyValue As Integer)
            ' Parent
            actor2dParentCollection = actors2D
            ' The collection's parent must be a ReferenceGeometry2D or this cast throws. The
            ' parent is cached here so SetDirty does not go through the collection each time.
            actor2dParentReferenceGeometry = actor2dParentCollection.Parent
            ' Key
            actor2dKeyValue = Actor3D.GetLastSetKeyValue(keyValue)
        End Sub

#End Region    ' Helper Methods

    End Class

End Namespace
