Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Attributes.GUIDHashes.GUIDHashesExtensions
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace ReferenceGeometry
''' <summary>
''' Note: This StreamSectionType signifies a gap in the version 1 file format (5b82a30). This gap is irrelevant simply for historical reasons, and this particular value will not change to maintain compatibility with that version.
''' In version 2, the storage of transformation data is consolidated into Geometry3DTransformationMatrixNode, which is addressable by unique keys.
''' Version 2 already had the enumeration available for Geometry3DLeafNode, but has an analoguous gap at value 63 there. This gap will be closed with the next file format. That is another reason for the *.b52 extension.
''' </summary>
<CLSCompliant(False)>
Public Class Geometry3DTransformationNode
	Inherits Geometry3DNodeBase

	''' <summary>
	''' Friend, so only code in this assembly constructs these nodes from a stream section.
	''' </summary>
	Friend Sub New(ByVal keyValue As Integer, reader As StreamSectionReader, referenceGeometry As ReferenceGeometry3D)
		MyBase.New(keyValue, reader, referenceGeometry)
	End Sub

	''' <summary>
	''' A connected node holding the transformation values (written for part 010 from
	''' Geometry3DNodeCollection.CreateAddTransformationGeometry3DNode).
	''' </summary>
	Friend Sub New(ByVal keyValue As Integer, ByVal values As Double(), ByVal referenceGeometry As ReferenceGeometry3D)
		MyBase.New(keyValue, True, referenceGeometry)
		Transformation = values
	End Sub

	Protected Overrides Sub ConnectInternal()
	End Sub

	Protected Overrides Function IsIdenticalInternal(ByVal other As Geometry3DNodeBase) As Boolean
		' This node holds no geometry or transformation data of its own, so it always reports
		' identical.
		Return True
	End Function

	Public Overrides Sub UpdateIsIdenticalHash()
		' Every node of this type shares one fixed hash, matching IsIdenticalInternal always
		' returning True.
		SetIsIdenticalHash(TransformationIsIdenticalHash)
	End Sub

	Protected Friend Overrides Sub FillGeometryStorageInfo(ByVal info As Geometry3DItemInfo)
		' Contributes nothing to NodeInfo
	End Sub

	''' <summary>
	''' Leaves both AABB and first untouched, so this node never starts or widens a bounding box.
	''' </summary>
	Protected Friend Overrides Sub AdjustAABB(ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
		' Contributes nothing to AABB
	End Sub

	Protected Friend Overrides Sub AdjustAABBTransformed(ByVal parentTransformation() As Double, ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
		' Contributes nothing to AABB
	End Sub

	Protected Overrides Sub GetFaceArraysInternal(withNormals As Boolean, withBranchTransformation As Boolean, ByRef faceVertices() As Double, ByRef faceIndices() As Long)
		' Outputs are Nothing, not empty arrays; callers must check for Nothing before using them.
		faceVertices = Nothing
		faceIndices = Nothing
		Return
	End Sub

	Protected Overrides Sub GetTriangleAndFaceArraysWithNormalsInternal(offset As Math.[Double].Vector3, ByRef vertices() As Single, ByRef normals() As Single, ByRef triangleIndices() As UInteger, ByRef faceIndices() As Integer, ByRef features() As UInteger)
		' All five outputs are Nothing, including normals and features.
		vertices = Nothing
		normals = Nothing
		triangleIndices = Nothing
		faceIndices = Nothing
		features = Nothing
	End Sub

	Protected Overrides Sub GetTriangleArraysInternal(ByRef vertices() As Double, ByRef triangleIndices() As Integer)
		vertices = Nothing
		triangleIndices = Nothing
		Return
	End Sub

	Protected Overrides Sub GetTriangleArraysWithNormalsInternal(ByRef vertices() As Double, ByRef triangleIndices() As Integer)
		vertices = Nothing
		triangleIndices = Nothing
		Return
	End Sub

	Friend Overrides Sub CollectLeafNodes(items As List(Of Geometry3DLeafNode))
		' Collects nothing
	End Sub

	Friend Overrides Sub CollectTransformedLeafNodeCopies(parentTransformation As Math.[Double].Matrix4, items As List(Of Geometry3DLeafNode), ByVal leafNodeKeyMap As Dictionary(Of Geometry3DNodeKey, Geometry3DNodeKey))
		' Collects nothing
	End Sub

	Protected Overrides Sub ResolveNodeUsageInternal(item As Dictionary(Of Geometry3DNodeBase, Boolean))
	End Sub

	Friend Overrides ReadOnly Property StreamSectionType() As Cube.SectionType
		Get
			Return CType(65, Cube.SectionType)
		End Get
	End Property

	''' <summary>
	''' Appends no payload of its own to the stream section.
	''' </summary>
	Friend Overrides Sub AppendToStreamSectionInternal(ByVal writer As StreamSectionWriter)
	End Sub

	Protected Overrides Sub SetDisposedInternal()
	End Sub

End Class
End Namespace
