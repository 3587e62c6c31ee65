' Face stores a planar polygon as flat coordinate arrays: one outer boundary and a list of inner
' boundaries (openings). Each vertex takes 3 values (x, y, z), or 6 when normals are interleaved
' after each point. The constructors make one pass over the outer boundary to cache an
' axis-aligned bounding box and a long hash code. These cached values change only through
' RecalculateAABBs, so code that changes coordinates must call it before relying on AABB, the
' overlap tests or Equals. Area and perimeter figures are passed per boundary to ActorHelper, and
' the 2D accessors drop z and normals, flattening inner boundaries into one value array plus
' cumulative vertex counts.
Imports System.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units
Imports LengthUnit = Belritro.Simplebim.Developer.Core.Units.LengthUnit

Namespace ReferenceGeometry
Public Class Face
    Implements IEquatable(Of Face)
    ''' <summary>
    ''' Flat outer boundary array, read with a stride of 3 or 6 depending on _hasNormals; every
    ''' method indexes x, y and z at offsets 0, 1 and 2 of each vertex.
    ''' </summary>
    Private _outerBoundaries As Double()
    Private _innerBoundaries As List(Of Double())
    ''' <summary>
    ''' Written only by GetAabb through its ByRef argument; the first check in Equals.
    ''' </summary>
    Private _longHashCode As Long
    Private _aabb As AxisAlignedBoundingBox
	''' <summary>
	''' Selects the vertex stride used by every loop over the arrays, so it must match how the
	''' arrays were packed.
	''' </summary>
	Private _hasNormals As Boolean


    ''' <summary>
    ''' The arrays are stored as given, not copied, so later changes made by the caller show through
    ''' this face. _hasNormals must be set before GetAabb runs, because GetAabb reads it to choose
    ''' the stride.
    ''' </summary>
    Public Sub New(ByVal outerBoundaries As Double(), ByVal innerBoundaries As List(Of Double()), ByVal hasNormals As Boolean)
        Me.OuterBoundaries = outerBoundaries
        Me.InnerBoundaries = innerBoundaries

        _hasNormals = hasNormals

        ' GetAabb fills _longHashCode through ByRef while it builds the box, so one pass sets both
        ' cached values.
        _aabb = GetAabb(_longHashCode)
    End Sub

    ''' <summary>
    ''' An empty inner list is created so that the loops over InnerBoundaries in the area, perimeter
    ''' and Z methods can run without a null check.
    ''' </summary>
    Public Sub New(ByVal outerBoundaries As Double(), ByVal hasNormals As Boolean)
        Me.OuterBoundaries = outerBoundaries
        InnerBoundaries = New List(Of Double())()
        _hasNormals = hasNormals
        _aabb = GetAabb(_longHashCode)
    End Sub

    Public Function GetLongHashCode() As Long
        Return _longHashCode
    End Function

    Public ReadOnly Property AABB() As AxisAlignedBoundingBox
        Get
            Return _aabb
        End Get
    End Property

    ''' <summary>
    ''' Builds a new box on each call with both z bounds set to 0, so the overlap tests compare only
    ''' the x and y extents.
    ''' </summary>
    Public ReadOnly Property AABB2D() As AxisAlignedBoundingBox
        Get
            Return New AxisAlignedBoundingBox(_aabb.XMin, _aabb.YMin, 0, _aabb.XMax, _aabb.YMax, 0)
        End Get
    End Property


    Public ReadOnly Property HasNormals() As Boolean
        Get
            Return _hasNormals
        End Get
    End Property

    ''' <summary>
    ''' Strict test: boxes that only touch count as not overlapping. For example, this X 0..1 and
    ''' other X 1..2 give XMax 1 &lt;= XMin 1, so the result is False.
    ''' </summary>
    Public Function IsOverlapping2D(ByVal face As Face) As Boolean
        Dim thisAABB As AxisAlignedBoundingBox = Me.AABB2D
        Dim otherAABB As AxisAlignedBoundingBox = face.AABB2D

        If thisAABB.XMin >= otherAABB.XMax OrElse thisAABB.XMax <= otherAABB.XMin OrElse thisAABB.YMin >= otherAABB.YMax OrElse thisAABB.YMax <= otherAABB.YMin Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same test with inclusive bounds: for the boxes 0..1 and 1..2, 1 &lt; 1 is false, so touching
    ''' boxes return True.
    ''' </summary>
    Public Function IsOverlapping2DIncludeEdges(ByVal face As Face) As Boolean
        Dim thisAABB As AxisAlignedBoundingBox = Me.AABB2D
        Dim otherAABB As AxisAlignedBoundingBox = face.AABB2D

        If thisAABB.XMin > otherAABB.XMax OrElse thisAABB.XMax < otherAABB.XMin OrElse thisAABB.YMin > otherAABB.YMax OrElse thisAABB.YMax < otherAABB.YMin Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The points defining the face.  The points will be layed out in the order of list of the 3 coordinates, i.e. x1, y1, z1, x2, y2, z2 etc.
    ''' </summary>
    Public Property OuterBoundaries() As Double()
        Get
            Return _outerBoundaries
        End Get
        Set(ByVal value As Double())
            _outerBoundaries = value
        End Set
    End Property

    Public ReadOnly Property OuterBoundaries2D() As Double()
        Get
            Dim vertexSize As Integer = 0
            If _hasNormals Then
                vertexSize = 6
            Else
                vertexSize = 3
            End If

            ' Two values are kept per vertex. Four vertices with normals are 24 values, and 24 / 6
            ' * 2 gives 8 slots.
            Dim boundaries2D(CInt(_outerBoundaries.Length / vertexSize * 2) - 1) As Double

            Dim currentInitialIndex As Integer = 0
            Dim currentIndex As Integer = 0
            ' Copies x and y of each vertex, then skips over z and any normal by advancing a full
            ' stride.
            While currentInitialIndex < _outerBoundaries.Length
                boundaries2D(currentIndex) = _outerBoundaries(currentInitialIndex)
                currentIndex += 1
                boundaries2D(currentIndex) = _outerBoundaries(currentInitialIndex + 1)
                currentIndex += 1
                currentInitialIndex += vertexSize
            End While

            Return boundaries2D
        End Get
    End Property

    ''' <summary>
    ''' Scans the z value at offset 2 of each vertex (indexes 2, 5, 8… for stride 3), seeding from
    ''' the first vertex. An empty array returns 0, the default Double.
    ''' </summary>
    Public Function HighestPoint() As Double
        Dim vertexSize As Integer = 0
        If _hasNormals Then
            vertexSize = 6
        Else
            vertexSize = 3
        End If

        Dim highest As Double
        Dim iZ As Integer = 0
        Dim zInitialized As Boolean = True
        While iZ < _outerBoundaries.Length
            If zInitialized Then
                highest = _outerBoundaries(iZ + 2)
                zInitialized = False
            ElseIf _outerBoundaries(iZ + 2) > highest Then
                highest = _outerBoundaries(iZ + 2)
            End If

            iZ += vertexSize
        End While

        Return highest
    End Function

    ''' <summary>
    ''' Mirrors HighestPoint with a less-than comparison and has the same empty-array result of 0.
    ''' </summary>
    Public Function LowestPoint() As Double
        Dim vertexSize As Integer = 0
        If _hasNormals Then
            vertexSize = 6
        Else
            vertexSize = 3
        End If

        Dim lowest As Double
        Dim iZ As Integer = 0
        Dim zInitialized As Boolean = True
        While iZ < _outerBoundaries.Length
            If zInitialized Then
                lowest = _outerBoundaries(iZ + 2)
                zInitialized = False
            ElseIf _outerBoundaries(iZ + 2) < lowest Then
                lowest = _outerBoundaries(iZ + 2)
            End If

            iZ += vertexSize
        End While

        Return lowest
    End Function

    ''' <summary>
    ''' Re-runs GetAabb, refreshing both the box and the long hash. Call this after changing
    ''' coordinates, for example after AddZToCoordinates.
    ''' </summary>
    Public Sub RecalculateAABBs()
        _aabb = GetAabb(_longHashCode)
    End Sub

    ''' <summary>
    ''' Reads values 3 to 5, which are the normal stored with the first vertex, and uses it as the
    ''' face's normal. The outer array then needs at least 6 values.
    ''' </summary>
    Public Function TryGetNormal(ByRef normal As Vector3) As Boolean
        If _hasNormals Then
            normal = New Vector3(_outerBoundaries(3), _outerBoundaries(4), _outerBoundaries(5))
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the first outer vertex's position (values 0 to 2), not a direction.
    ''' </summary>
    Public Function GetPlaneVector() As Vector3
        Return New Vector3(_outerBoundaries(0), _outerBoundaries(1), _outerBoundaries(2))
    End Function

    ''' <summary>
    ''' The points defining the inner boundaries of the face, grouped by inner boundary curves.  In these curves the points will be
    ''' layed out in the order of list of the 3 coordinates, i.e. x1, y1, z1, x2, y2, z2 etc.
    ''' </summary>
    Public Property InnerBoundaries() As List(Of Double())
        Get
            Return _innerBoundaries
        End Get
        Set(ByVal value As List(Of Double()))
            _innerBoundaries = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the inner boundaries of the face as a single array.
    ''' </summary>
    ''' <param name="innerBoundariesArray">Boundary points set.</param>
    ''' <param name="innerBoundariesSizesArray">An array of boundaries sizes.</param>
    Public Function TryGetInnerBoundariesArray(ByRef innerBoundariesArray As Double(), ByRef innerBoundariesSizesArray As Long()) As Boolean
        ' When there are no inner boundaries it returns False and leaves both ByRef arguments as
        ' they were.
        If InnerBoundaries.Count <= 0 Then
            Return False
        End If

        Dim totalValueCount As Integer = 0
        For Each boundaryArray As Double() In InnerBoundaries
            ' Every raw value is counted, so any interleaved normals are copied along with the
            ' points.
            totalValueCount += boundaryArray.Count()
        Next
        Dim valuesArray(totalValueCount - 1) As Double
        Dim sizesArray(InnerBoundaries.Count - 1) As Long

        Dim currentIndex As Integer = 0
        Dim iArrayIndex As Integer = 0
        Dim vertexCount As Integer = 0
        For Each boundaryArray As Double() In InnerBoundaries
            For i As Integer = 0 To boundaryArray.Length - 1
                valuesArray(currentIndex) = boundaryArray(i)
                currentIndex += 1
            Next

            ' The sizes array holds running vertex counts, each taken as length / 3. Holes of 12
            ' and 9 values give sizes {4, 7}.
            vertexCount += CInt(boundaryArray.Length / 3)
            sizesArray(iArrayIndex) = vertexCount

            iArrayIndex += 1
        Next

        innerBoundariesArray = valuesArray
        innerBoundariesSizesArray = sizesArray
        Return True
    End Function

    ''' <summary>
    ''' Sets z as the z coordinate of every point.
    ''' </summary>
    Public Sub AddZToCoordinates(ByVal z As Double)
        ' Overwrites z in place in the stored arrays, which are shared with whoever supplied them.
        ' The cached box and hash are not updated here.
        Dim increment As Integer = 3
        If HasNormals Then
            increment = 6
        End If

        ' Modify outer polygon.
        For i As Integer = 0 To _outerBoundaries.Length - 1 Step increment
            _outerBoundaries(i + 2) = z
        Next

        ' Modify inner polygons.
        For Each innerBoundary As Double() In InnerBoundaries
            For pi As Integer = 0 To innerBoundary.Length - 1 Step increment
                innerBoundary(pi + 2) = z
            Next
        Next
    End Sub

    ''' <summary>
    ''' Gets the 2D projection of the inner boundaries of the face as a single array.
    ''' </summary>
    ''' <param name="innerBoundariesArray">Boundary points set.</param>
    ''' <param name="innerBoundariesSizesArray">An array of boundaries sizes.</param>
    Public Function TryGetInnerBoundariesArray2D(ByRef innerBoundariesArray As Double(), ByRef innerBoundariesSizesArray As Long()) As Boolean
        ' Like TryGetInnerBoundariesArray, but each vertex keeps only x and y. It also returns
        ' False without touching its arguments when there are no inner boundaries.
        If InnerBoundaries.Count <= 0 Then
            Return False
        End If

        Dim totalValueCount As Integer = 0
        Dim vertexSize As Integer = 0
        If _hasNormals Then
            vertexSize = 6
        Else
            vertexSize = 3
        End If
        For Each boundaryArray As Double() In InnerBoundaries
            ' A 4-vertex hole with normals has 24 values and contributes 24 / 6 * 2 = 8 values,
            ' with a size entry of 4.
            totalValueCount += CInt(boundaryArray.Count() / vertexSize * 2)
        Next
        Dim valuesArray(totalValueCount - 1) As Double
        Dim sizesArray(InnerBoundaries.Count - 1) As Long

        Dim currentIndex As Integer = 0
        Dim iArrayIndex As Integer = 0
        Dim vertexCount As Integer = 0
        For Each boundaryArray As Double() In InnerBoundaries
            Dim boundaryIndex As Integer = 0
            While boundaryIndex < boundaryArray.Length
                valuesArray(currentIndex) = boundaryArray(boundaryIndex)
                currentIndex += 1
                ' Reads the y value right after x, then skips the rest of the stride.
                valuesArray(currentIndex) = boundaryArray(boundaryIndex + 1)
                currentIndex += 1
                boundaryIndex += vertexSize
            End While

            ' The sizes are cumulative vertex counts, taken as length / vertexSize.
            vertexCount += CInt(boundaryArray.Length / vertexSize)
            sizesArray(iArrayIndex) = vertexCount

            iArrayIndex += 1
        Next

        innerBoundariesArray = valuesArray
        innerBoundariesSizesArray = sizesArray
        Return True
    End Function

    Public Function GetGrossArea() As Double
        ' The area calculation is delegated to ActorHelper, which receives the outer array and the
        ' normals flag so it can read the same stride.
        Dim grossArea As Double = ActorHelper.GetConvexPolygonArea(OuterBoundaries, True, _hasNormals)
        Return grossArea
    End Function

    ''' <summary>
    ''' Net area is the outer area minus the sum of the opening areas. A gross area of 10 with holes
    ''' of 2 and 1.5 gives 6.5.
    ''' </summary>
    Public Function GetNetArea() As Double
        Dim grossArea As Double = ActorHelper.GetConvexPolygonArea(OuterBoundaries, True, _hasNormals)
        Dim openingArea As Double = 0

        For Each innerBoundary As Double() In InnerBoundaries
            openingArea += ActorHelper.GetConvexPolygonArea(innerBoundary, True, _hasNormals)
        Next

        Return grossArea - openingArea
    End Function

    Public Function GetOpeningArea() As Double
        Dim totalArea As Double = 0
        For Each innerBoundary As Double() In InnerBoundaries
            totalArea += ActorHelper.GetConvexPolygonArea(innerBoundary, True, _hasNormals)
        Next

        Return totalArea
    End Function

    ''' <summary>
    ''' Only openings strictly below the threshold are counted. With threshold 1.0 and holes of area
    ''' 0.5, 1.0 and 0.2, it returns 0.7, count becomes 2 and the list holds the two matching arrays
    ''' (the same references, not copies).
    ''' </summary>
    Public Function GetSpecialOpeningAreaAndCount(ByVal threshold As Double, ByRef count As Integer, ByRef smallInnerBoundaries As List(Of Double())) As Double
        Dim totalArea As Double = 0.0
        Dim smallCount As Integer = 0
        Dim smallBoundaries As New List(Of Double())()

        For Each innerBoundary As Double() In InnerBoundaries
            Dim area As Double = ActorHelper.GetConvexPolygonArea(innerBoundary, True, _hasNormals)

            If area < threshold Then
                totalArea += area
                smallCount += 1
                smallBoundaries.Add(innerBoundary)
            End If
        Next

        smallInnerBoundaries = smallBoundaries
        count = smallCount

        Return totalArea
    End Function

    ''' <summary>
    ''' The only member here that allows InnerBoundaries to be Nothing; the other inner-boundary
    ''' loops iterate it directly.
    ''' </summary>
    Public Function GetNumberOfOpenings() As Integer
        If InnerBoundaries Is Nothing Then
            Return 0
        End If

        Return InnerBoundaries.Count
    End Function

    Public Function GetOuterPerimeter() As Double
        Return ActorHelper.GetPolygonPerimeter(OuterBoundaries, True, _hasNormals)
    End Function

    ''' <summary>
    ''' Sums each opening's perimeter, giving 0 when there are no openings.
    ''' </summary>
    Public Function GetInnerPerimeter() As Double
        Dim totalPerimeter As Double = 0
        For Each innerBoundary As Double() In InnerBoundaries
            totalPerimeter += ActorHelper.GetPolygonPerimeter(innerBoundary, True, _hasNormals)
        Next

        Return totalPerimeter
    End Function

    ''' <summary>
    ''' Single pass over the outer boundary: the first vertex seeds all six bounds, and later
    ''' vertices widen them. An empty outer array yields an all-zero box and a hash of 0.
    ''' </summary>
    Private Function GetAabb(ByRef longHashCode As Long) As AxisAlignedBoundingBox
        Dim xMin As Double, yMin As Double, zMin As Double
        Dim xMax As Double, yMax As Double, zMax As Double
        Dim i As Integer = 0
        longHashCode = 0
        Dim increment As Integer = 0

        If _hasNormals Then
            increment = 6
        Else
            increment = 3
        End If

        While i < _outerBoundaries.Length
            If i = 0 Then
                xMin = _outerBoundaries(i)
                yMin = _outerBoundaries(i + 1)
                xMax = _outerBoundaries(i)
                yMax = _outerBoundaries(i + 1)
                zMin = _outerBoundaries(i + 2)
                zMax = _outerBoundaries(i + 2)
            Else
                If xMin > _outerBoundaries(i) Then
                    xMin = _outerBoundaries(i)
                End If
                If yMin > _outerBoundaries(i + 1) Then
                    yMin = _outerBoundaries(i + 1)
                End If
                If zMin > _outerBoundaries(i + 2) Then
                    zMin = _outerBoundaries(i + 2)
                End If
                If xMax < _outerBoundaries(i) Then
                    xMax = _outerBoundaries(i)
                End If
                If yMax < _outerBoundaries(i + 1) Then
                    yMax = _outerBoundaries(i + 1)
                End If
                If zMax < _outerBoundaries(i + 2) Then
                    zMax = _outerBoundaries(i + 2)
                End If
            End If

            ' Plain assignment, not accumulation: after the loop the field holds the XOR of the
            ' last visited vertex's x, y and z hashes, with the Integer result widened to Long.
            longHashCode = _outerBoundaries(i).GetHashCode() Xor _
                _outerBoundaries(i + 1).GetHashCode() Xor _
                _outerBoundaries(i + 2).GetHashCode()

            i += increment
        End While

        Return New AxisAlignedBoundingBox(xMin, yMin, zMin, xMax, yMax, zMax)
    End Function

    ''' <summary>
    ''' Converts each axis's min and max to metres and returns False if any extent exceeds
    ''' 10,000,000 m. For example, x from 0 to 2e10 mm is 2e7 m, which gives False. It returns True
    ''' when the model has no 3D reference geometry or its unit cannot be converted. Passing an
    ''' object that is not a Model throws on the DirectCast.
    ''' </summary>
    Private Shared Function IsWithinCoordinateLimits(ByVal model As Object, ByVal xMin As Double, ByVal xMax As Double, ByVal yMin As Double, ByVal yMax As Double, ByVal zMin As Double, ByVal zMax As Double) As Boolean
        Dim modelUnit As LengthUnit = Nothing
        Dim convertedMax As Double = 0
        Dim isWithinLimits As Boolean = True

        If DirectCast(model, Model).ReferenceGeometry3D Is Nothing Then
            Return True
        End If

        modelUnit = DirectCast(model, Model).ReferenceGeometry3D.LengthUnit

        If Application.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Metre)) Then
            Dim convertedXMin As Double = Application.UnitUtility.ConvertMeasureValue(xMin, modelUnit, New LengthUnit(DimensionalUnitName.Metre))
            convertedMax = Application.UnitUtility.ConvertMeasureValue(xMax, modelUnit, New LengthUnit(DimensionalUnitName.Metre))
            If Abs(convertedXMin - convertedMax) > 10000000.0 Then
                isWithinLimits = False
            End If
        End If

        If Application.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Metre)) Then
            Dim convertedYMin As Double = Application.UnitUtility.ConvertMeasureValue(yMin, modelUnit, New LengthUnit(DimensionalUnitName.Metre))
            convertedMax = Application.UnitUtility.ConvertMeasureValue(yMax, modelUnit, New LengthUnit(DimensionalUnitName.Metre))
            If Abs(convertedYMin - convertedMax) > 10000000.0 Then
                isWithinLimits = False
            End If
        End If

        If Application.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Metre)) Then
            Dim convertedZMin As Double = Application.UnitUtility.ConvertMeasureValue(zMin, modelUnit, New LengthUnit(DimensionalUnitName.Metre))
            convertedMax = Application.UnitUtility.ConvertMeasureValue(zMax, modelUnit, New LengthUnit(DimensionalUnitName.Metre))
            If Abs(convertedZMin - convertedMax) > 10000000.0 Then
                isWithinLimits = False
            End If
        End If

        Return isWithinLimits
    End Function

    ''' <summary>
    ''' Hashes only the outer array length. This stays consistent with Equals, because equal faces
    ''' must have equal lengths.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return _outerBoundaries.Length.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        If TypeOf obj Is Face Then
            ' Hands off to the typed overload so that both Equals paths use the same comparison.
            Return Equals(DirectCast(obj, Face))
        End If

        Return False
    End Function

    ''' <summary>
    ''' Cheap checks run first (the cached hash, then the six cached bounds, then the length),
    ''' followed by an exact value-by-value comparison of the outer array, normals included. Inner
    ''' boundaries and the normals flag are not compared. The argument must not be Nothing, because
    ''' its members are read immediately.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As Face) As Boolean Implements IEquatable(Of Face).Equals
        If _longHashCode <> other.GetLongHashCode() Then
            Return False
        End If

        If _aabb.XMin <> other._aabb.XMin OrElse _aabb.YMin <> other._aabb.YMin OrElse _aabb.ZMin <> other._aabb.ZMin OrElse _aabb.XMax <> other._aabb.XMax OrElse _aabb.YMax <> other._aabb.YMax OrElse _aabb.ZMax <> other._aabb.ZMax Then
            Return False
        End If

        If _outerBoundaries.Length <> other.OuterBoundaries.Length Then
            Return False
        End If

        Dim vertexIndex As Integer = 0
        While vertexIndex < _outerBoundaries.Length
            If _outerBoundaries(vertexIndex) <> other.OuterBoundaries(vertexIndex) Then
                Return False
            End If
            vertexIndex += 1
        End While

        Return True
    End Function
End Class
End Namespace
