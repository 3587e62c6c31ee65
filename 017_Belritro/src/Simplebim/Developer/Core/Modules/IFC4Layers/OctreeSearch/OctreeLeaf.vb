' Pairs a row with its bounding box as the unit stored in OctreeNode item dictionaries; two leaves
' are equal only when their boxes compare equal through Equals and both refer to the same row
' object.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Simplebim.Developer.Core.Modules.IFC4Layers.OctreeSearch
Public Structure OctreeLeaf

    Public AABB As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox
    Public Row As RowView

    Public Sub New(ByVal AABB As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal obj As RowView)
        Me.AABB = AABB
        Me.Row = obj
    End Sub

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim _leaf As OctreeLeaf = CType(obj, OctreeLeaf)

        Return _leaf.AABB.Equals(Me.AABB) AndAlso _leaf.Row Is Me.Row
    End Function
End Structure
End Namespace
