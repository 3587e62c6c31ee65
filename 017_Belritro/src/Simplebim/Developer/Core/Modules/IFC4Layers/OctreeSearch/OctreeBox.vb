Namespace Simplebim.Developer.Core.Modules.IFC4Layers.OctreeSearch
''' <summary>
''' An axis aligned boundingbox that has a %within function.
''' </summary>
Public Structure OctreeBox
    Implements IEquatable(Of OctreeBox)

#Region " Translation members "

#End Region

    Public xMin, yMin As Double
    Public xMax, yMax As Double
    Public zMin, zMax As Double

    ''' <summary>
    ''' Note that the argument order is max before min on each axis.
    ''' </summary>
    Public Sub New(ByVal AABB As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox)
        Me.New(AABB.XMax, AABB.XMin, AABB.YMax, AABB.YMin, AABB.ZMax, AABB.ZMin)
    End Sub
    Public Sub New(ByVal xMax As Double, _
                    ByVal xMin As Double, _
                    ByVal yMax As Double, _
                    ByVal yMin As Double, _
                    ByVal zMax As Double, _
                    ByVal zMin As Double)

        ' Min and max are put in order, so swapped values give the same box. For example, xMax 0
        ' and xMin 10 give xMin 0 and xMax 10.
        Me.xMin = System.Math.Min(xMin, xMax)
        Me.zMin = System.Math.Min(zMin, zMax)
        Me.yMin = System.Math.Min(yMin, yMax)
        Me.xMax = System.Math.Max(xMin, xMax)
        Me.zMax = System.Math.Max(zMin, zMax)
        Me.yMax = System.Math.Max(yMin, yMax)


    End Sub
    ''' <summary>
    ''' rect stands for rectagle
    ''' </summary>
    ''' <param name="rect">rect stands for rectagle</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function within(ByVal rect As OctreeBox) As Boolean
        ' this rect within passed rect (lbClient like)
        If Me.xMax < rect.xMin OrElse Me.xMin > rect.xMax OrElse Me.yMin > rect.yMax OrElse Me.yMax < rect.yMin OrElse Me.zMin > rect.zMax OrElse Me.zMax < rect.zMin Then
            ' This is an overlap test, not a containment test. The x, y and z extents are all
            ' compared.
            Return False
        End If

        ' Boxes that only touch still count as overlapping, e.g. xMax 5 against xMin 5.
        Return True
    End Function
    ''' <summary>
    ''' Tests this box against the given axis aligned bounding box.
    ''' </summary>
    ''' <param name="AABB">the axis aligned boxes</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function within(ByVal AABB As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox) As Boolean
        Return within(New OctreeBox(AABB))
    End Function
    Public Overloads Function Equals(ByVal box As OctreeBox) As Boolean Implements IEquatable(Of OctreeBox).Equals
        ' All six values must match exactly, with no tolerance.
        If Me.xMax = box.xMax AndAlso
            Me.xMin = box.xMin AndAlso
            Me.yMax = box.yMax AndAlso
            Me.yMin = box.yMin AndAlso
            Me.zMax = box.zMax AndAlso
            Me.zMin = box.zMin Then
            Return True
        End If

        Return False
    End Function

End Structure
End Namespace
