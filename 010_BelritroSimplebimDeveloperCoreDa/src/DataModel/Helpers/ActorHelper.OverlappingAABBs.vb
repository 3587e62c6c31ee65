' Provides static geometry helpers on the partial ActorHelper class: tolerance-aware overlap tests
' for axis-aligned bounding boxes in 3D and in the XY plane, and a way to carry a box through a
' 4x4 transformation. The transformation helper relies on a private min/max accumulator. The two
' Try functions reject zero model or item handles, or fill in defaults for arguments, and then
' forward to EvaluateBooleanOperation and a longer TryFindOverlap overload, passing their ByRef
' outputs through.
Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

#Region "Methods"

    ''' <summary>
    ''' Separating-axis test: returns False as soon as any axis shows AABB1 entirely on one side of
    ''' AABB2. Each side of AABB1 is pulled inward by tolerance, so a positive tolerance demands a
    ''' penetration deeper than it. borderIncluded decides whether touching counts. Example with
    ''' tolerance 0, AABB1 X from 0 to 1 and AABB2 X from 1 to 2: with borderIncluded the check is 1
    ''' &lt; 1, which is false, so the boxes overlap. Without it the check is 1 &lt;= 1, which is
    ''' true, so the function returns False.
    ''' </summary>
    Public Shared Function AreOverlappingAABBs(AABB1 As ReferenceGeometry.AxisAlignedBoundingBox, AABB2 As ReferenceGeometry.AxisAlignedBoundingBox, borderIncluded As Boolean, tolerance As Double) As Boolean

        If borderIncluded Then
            If (AABB1.XMin + tolerance > AABB2.XMax) Then Return False
            If (AABB1.XMax - tolerance < AABB2.XMin) Then Return False
            If (AABB1.YMin + tolerance > AABB2.YMax) Then Return False
            If (AABB1.YMax - tolerance < AABB2.YMin) Then Return False
            If (AABB1.ZMin + tolerance > AABB2.ZMax) Then Return False
            If (AABB1.ZMax - tolerance < AABB2.ZMin) Then Return False
        Else
            If (AABB1.XMin + tolerance >= AABB2.XMax) Then Return False
            If (AABB1.XMax - tolerance <= AABB2.XMin) Then Return False
            If (AABB1.YMin + tolerance >= AABB2.YMax) Then Return False
            If (AABB1.YMax - tolerance <= AABB2.YMin) Then Return False
            If (AABB1.ZMin + tolerance >= AABB2.ZMax) Then Return False
            If (AABB1.ZMax - tolerance <= AABB2.ZMin) Then Return False
        End If

        ' Reached only when no axis separated the boxes.
        Return True

    End Function

    ''' <summary>
    ''' Same rules as AreOverlappingAABBs, but Z is never checked. Boxes at any heights overlap if
    ''' their XY footprints do.
    ''' </summary>
    Public Shared Function AreOverlappingAABBsIn2D(AABB1 As ReferenceGeometry.AxisAlignedBoundingBox, AABB2 As ReferenceGeometry.AxisAlignedBoundingBox, borderIncluded As Boolean, tolerance As Double) As Boolean

        If borderIncluded Then
            If (AABB1.XMin + tolerance > AABB2.XMax) Then Return False
            If (AABB1.XMax - tolerance < AABB2.XMin) Then Return False
            If (AABB1.YMin + tolerance > AABB2.YMax) Then Return False
            If (AABB1.YMax - tolerance < AABB2.YMin) Then Return False
        Else
            If (AABB1.XMin + tolerance >= AABB2.XMax) Then Return False
            If (AABB1.XMax - tolerance <= AABB2.XMin) Then Return False
            If (AABB1.YMin + tolerance >= AABB2.YMax) Then Return False
            If (AABB1.YMax - tolerance <= AABB2.YMin) Then Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Multiplies all eight corners of the box by the matrix and returns the box that bounds the
    ''' results. Under a rotation this box can be larger than the original. For example, a unit
    ''' square turned 45 degrees about Z spans about 1.414 in X and in Y.
    ''' </summary>
    Public Shared Function GetTransformedAABB(transformationMatrix As Core.Math.Double.Matrix4, AABB As ReferenceGeometry.AxisAlignedBoundingBox) As ReferenceGeometry.AxisAlignedBoundingBox

        Dim one As Boolean
        Dim array As Core.Math.Double.Vector3()
        Dim minX, minY, minZ, maxX, maxY, maxZ As Double
        Dim i As Integer
        Dim v As Core.Math.Double.Vector3
        Dim transformedAABB As ReferenceGeometry.AxisAlignedBoundingBox

        ' Marks the first corner, whose coordinates seed both the minimum and the maximum.
        one = True
        ' The upper bound 7 gives eight elements, one per corner: indexes 0 to 3 lie at ZMin and 4
        ' to 7 at ZMax.
        array = New Core.Math.Double.Vector3(7) {}
        array(0) = New Core.Math.Double.Vector3(AABB.XMin, AABB.YMin, AABB.ZMin)
        array(1) = New Core.Math.Double.Vector3(AABB.XMin, AABB.YMax, AABB.ZMin)
        array(2) = New Core.Math.Double.Vector3(AABB.XMax, AABB.YMax, AABB.ZMin)
        array(3) = New Core.Math.Double.Vector3(AABB.XMax, AABB.YMin, AABB.ZMin)
        array(4) = New Core.Math.Double.Vector3(AABB.XMin, AABB.YMin, AABB.ZMax)
        array(5) = New Core.Math.Double.Vector3(AABB.XMin, AABB.YMax, AABB.ZMax)
        array(6) = New Core.Math.Double.Vector3(AABB.XMax, AABB.YMax, AABB.ZMax)
        array(7) = New Core.Math.Double.Vector3(AABB.XMax, AABB.YMin, AABB.ZMax)

        For i = 0 To 7

            v = array(i) * transformationMatrix
            If one Then
                minX = v.X
                minY = v.Y
                minZ = v.Z
                maxX = v.X
                maxY = v.Y
                maxZ = v.Z
                one = False
            Else
                ' Later corners only widen the running bounds.
                ActorHelper.SortBottomPointsOutOfArray(minX, minY, minZ, maxX, maxY, maxZ, v.X, v.Y, v.Z)
            End If
        Next
        transformedAABB = New ReferenceGeometry.AxisAlignedBoundingBox(minX, minY, minZ, maxX, maxY, maxZ)

        Return transformedAABB

    End Function

    ''' <summary>
    ''' Despite the parameter names, the incoming point widens both ends. Each coordinate lowers the
    ''' matching minimum or raises the matching maximum when it falls outside.
    ''' </summary>
    Private Shared Sub SortBottomPointsOutOfArray(ByRef minX As Double, ByRef minY As Double, ByRef minZ As Double, ByRef maxX As Double, ByRef maxY As Double, ByRef maxZ As Double, newMinX As Double, newMinY As Double, newMinZ As Double)

        If minX > newMinX Then minX = newMinX
        If minY > newMinY Then minY = newMinY
        If minZ > newMinZ Then minZ = newMinZ
        If maxX < newMinX Then maxX = newMinX
        If maxY < newMinY Then maxY = newMinY
        If maxZ < newMinZ Then maxZ = newMinZ
    End Sub



    Public Shared Function TryBooleanOperation3D(owlModel As Int64,
                                                 firstItem As Int64,
                                                 secondItem As Int64,
                                                 operationType As BooleanOperationType,
                                                 getGeometry As Boolean,
                                                 calculateVolume As Boolean,
                                                 calculateArea As Boolean,
                                                 ByRef volume As Double,
                                                 ByRef area As Double,
                                                 ByRef numberOfIndices As Integer,
                                                 ByRef numberOfVertices As Integer,
                                                 ByRef numberOfFaces As Integer,
                                                 ByRef instanceVertices As Double(),
                                                 ByRef instanceIndices As Integer(),
                                                 ByRef instanceFaces As Integer()) As Boolean

        Dim firstItemBackup As Int64
        Dim secondItemBackup As Int64

        ' An Int64 compared with Nothing is compared with 0, so a zero model or item handle
        ' returns False before any evaluation.
        If owlModel = Nothing OrElse firstItem = Nothing OrElse secondItem = Nothing Then Return False
        firstItemBackup = firstItem
        secondItemBackup = secondItem
        ' Volume, area, counts and arrays are filled only by EvaluateBooleanOperation, and its
        ' return value becomes this function's result.
        Return EvaluateBooleanOperation(owlModel,
                                         firstItemBackup,
                                         secondItemBackup,
                                         operationType,
                                         getGeometry, calculateVolume, calculateArea, volume, area, numberOfIndices, numberOfVertices, numberOfFaces, instanceVertices, instanceIndices, instanceFaces)

    End Function


    ''' <summary>
    ''' Convenience overload that passes Nothing for the fourth argument of the longer
    ''' TryFindOverlap. It discards that overload's distance and spatial relationship outputs and
    ''' returns its result.
    ''' </summary>
    Public Shared Function TryFindOverlap(owlModel As Int64, firstItem As Int64, secondItem As Int64, loadNormals As Boolean, useFaces As Boolean, geometryName As String, getGeometry As Boolean, ByRef IsLarger As Boolean, ByRef numberOfIndices As Integer,
                                          ByRef numberOfVertices As Integer, ByRef numberOfFaces As Integer, ByRef instanceVertices As Double(), ByRef instanceIndices As Integer(), ByRef faceIndices As Integer()) As Boolean
        Dim spatialRelationship As SpatialRelationship
        Dim distance As Double
        Return TryFindOverlap(owlModel, firstItem, secondItem, Nothing, loadNormals, useFaces, geometryName, getGeometry, IsLarger, numberOfIndices,
                                          numberOfVertices, numberOfFaces, instanceVertices, instanceIndices, faceIndices, distance, spatialRelationship)
    End Function


#End Region

End Class
End Namespace
