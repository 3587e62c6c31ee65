' Defines the contract for a geometry actor: a placement matrix kept as a flat Double array that
' can be set or cleared, plus axis-aligned bounding boxes as objects or arrays, both untransformed
' and transformed. Derived classes supply the storage and computation.
Imports Belritro.Simplebim.Developer.Core.Math

Namespace ReferenceGeometry

    Public MustInherit Class ActorBase

        Protected Sub New()
        End Sub

        Public MustOverride ReadOnly Property TransformationMatrix As Double()
        Public MustOverride Sub SetTransformationMatrix(matrix As Double())
        Public MustOverride Sub ClearTransformation()

        Public MustOverride ReadOnly Property AABB As AxisAlignedBoundingBox
        Public MustOverride ReadOnly Property AABBTransformed As AxisAlignedBoundingBox
        Public MustOverride ReadOnly Property AABBArray As Double()
        Public MustOverride ReadOnly Property AABBArrayTransformed As Double()

        ''' <summary>
        ''' Takes an explicit Matrix4 instead of reading the stored TransformationMatrix, so callers
        ''' can ask for a box under any transformation.
        ''' </summary>
        Public MustOverride Function GetAABBTransformed(transformationMatrix As Global.Belritro.Simplebim.Developer.Core.Math.Double.Matrix4) As AxisAlignedBoundingBox
    End Class
End Namespace
