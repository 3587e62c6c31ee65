' Holds one planar face as flat coordinate arrays, with an outer loop plus any number of hole
' loops, and derives from them a bounding box, a cached long hash, 2D projections, heights, areas
' and the perimeter. Each vertex takes three doubles (X, Y, Z), or six when the face was built
' with normals, with the extra three after the position. Every method that walks the arrays picks
' its stride from HasNormals. The constructor fills the bounding box and the hash together through
' RecalculateAABBInternal, and Equals checks those cached values before comparing coordinates, so
' a caller that replaces OuterBoundaries must then run RecalculateAABBs. Area and perimeter work
' is handed to ActorHelper.
Option Strict On

Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace ReferenceGeometry
    ''' <summary>
    ''' Represents a face with inner boundaries (holes), describes elements referenced by IfcFaceBased.
    ''' Holes should not have an explicit contour. They exist only as holes within the area of the face.
    ''' </summary>
    ''' <remarks>Corresponds directly to the IfcFace IFC-Entity.</remarks>
    Public Class Face
        Implements IEquatable(Of Face)

        ''' <summary>
        ''' Creates a new face without inner boundaries.
        ''' </summary>
        ''' <param name="outerBoundaries"></param>
        ''' <param name="hasNormals"></param>
        Public Sub New(outerBoundaries() As Double, hasNormals As Boolean)
            ' Passes a fresh empty list, so InnerBoundaries is not Nothing on this path and both
            ' TryGetInnerBoundaries methods return False.
            Me.New(outerBoundaries, New List(Of Double()), hasNormals)
        End Sub

        ''' <summary>
        ''' Creates a new face.
        ''' </summary>
        ''' <param name="outerBoundaries"></param>
        ''' <param name="innerBoundaries"></param>
        ''' <param name="hasNormals"></param>
        Public Sub New(outerBoundaries() As Double, innerBoundaries As List(Of Double()), hasNormals As Boolean)
            ' The arrays are stored as given, not copied here. RecalculateAABBInternal reads
            ' OuterBoundaries and the stride from m_hasNormals, so both must be assigned before
            ' the call below.
            Me.OuterBoundaries = outerBoundaries
            Me.InnerBoundaries = innerBoundaries
            Me.m_hasNormals = hasNormals
            ' An empty outer array leaves the box at all zeros and the hash at 0, because the
            ' scanning loop never runs.
            Me._aabb = RecalculateAABBInternal(Me._longHashCode)
        End Sub

        ''' <summary>
        ''' Written only by RecalculateAABBInternal through its ByRef argument, from the constructor
        ''' or RecalculateAABBs. Reassigning OuterBoundaries does not refresh it.
        ''' </summary>
        Private _longHashCode As Long

        ''' <summary>
        ''' Returns a long hash to for this instance based on its VertexCoordinates (X1Y1Z1X2Y2Z2....)
        ''' </summary>
        ''' <returns></returns>
        Public Function GetLongHashCode() As Long
            Return _longHashCode
        End Function

        ''' <summary>
        ''' Gets the AxisAlignedBoundingBox for this face.
        ''' </summary>
        Public ReadOnly Property AABB As AxisAlignedBoundingBox
            Get
                Return Me._aabb
            End Get
        End Property

        ''' <summary>
        ''' Gets the 2D AxisAlignedBoundingBox (x and y values from the box, z is set to 0) for this face.
        ''' </summary>
        Public ReadOnly Property AABB2D As AxisAlignedBoundingBox
            Get
                ' Builds a new box on every call from the cached 3D box, so it matches
                ' OuterBoundaries only as of the last recalculation.
                Dim result As New AxisAlignedBoundingBox(Me._aabb.XMin, Me._aabb.YMin, 0.0, Me._aabb.XMax, Me._aabb.YMax, 0.0)
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Aabb for this face.
        ''' </summary>
        Private _aabb As AxisAlignedBoundingBox

        ''' <summary>
        ''' Does this face has normals?
        ''' </summary>
        ''' <remarks>If not outerBoundaries don't have normals.</remarks>
        Public ReadOnly Property HasNormals() As Boolean
            Get
                Return m_hasNormals
            End Get
        End Property
        ''' <summary>
        ''' Set once in the constructor. Every stride choice below (3 or 6 doubles per vertex) reads
        ''' it.
        ''' </summary>
        Private m_hasNormals As Boolean

        ''' <summary>
        ''' Gets or sets the outer boundaries for this face.
        ''' </summary>
        Public Property OuterBoundaries() As Double()
        ''' <summary>
        ''' Gets the outer boundaries as 2D coordinates (normals are ignored). X1Y1X2Y2
        ''' </summary>
        Public ReadOnly Property OuterBoundaries2D() As Double()
            Get
                ' Stride is three position values, plus three normal values when present.
                Dim numofcoordinates As Integer = 0
                If HasNormals Then
                    numofcoordinates = 6
                Else
                    numofcoordinates = 3
                End If

                ' Two slots per vertex, where the vertex count is Length divided by the stride.
                ' For example, four vertices with normals give 24 values, and 24 / 6 * 2 = 8
                ' slots. The length must be a multiple of the stride for the copy loop to fit the
                ' array.
                Dim lines(CInt(OuterBoundaries.Length / numofcoordinates * 2) - 1) As Double
                Dim currentvertex As Integer = 0
                Dim linecounter As Integer = 0

                ' Copies X and Y of each vertex and skips Z and any normal by stepping a whole
                ' stride.
                Do While currentvertex < OuterBoundaries.Length
                    lines(linecounter) = OuterBoundaries(currentvertex)
                    linecounter += 1
                    lines(linecounter) = OuterBoundaries(currentvertex + 1)
                    linecounter += 1
                    currentvertex += numofcoordinates
                Loop

                Return lines
            End Get
        End Property

        ''' <summary>
        ''' The highest point of the outerBoundaries.
        ''' </summary>
        ''' <returns></returns>
        Public Function HighestPoint() As Double
            Dim firstround As Boolean
            Dim highestValue As Double
            Dim numofcoordinates As Integer = 0
            If HasNormals Then
                numofcoordinates = 6
            Else
                numofcoordinates = 3
            End If
            Dim currentvertex As Integer = 0
            ' Keeps the largest Z (offset 2 of each vertex) over the outer loop, with the first
            ' vertex seeding the running value. An empty array returns 0.0 because the loop never
            ' runs.
            firstround = True
            Do While currentvertex < Me.OuterBoundaries.Length
                If firstround = True Then
                    highestValue = Me.OuterBoundaries(currentvertex + 2)
                    firstround = False
                ElseIf Me.OuterBoundaries(currentvertex + 2) > highestValue Then
                    highestValue = Me.OuterBoundaries(currentvertex + 2)
                End If
                currentvertex += numofcoordinates
            Loop
            Return highestValue
        End Function

        ''' <summary>
        ''' The lowest point of the outerBoundaries.
        ''' </summary>
        ''' <returns></returns>
        Public Function LowestPoint() As Double
            Dim firstround As Boolean
            Dim lowestValue As Double
            Dim numofCoordinates As Integer = 0
            If HasNormals Then
                numofCoordinates = 6
            Else
                numofCoordinates = 3
            End If

            Dim currentvertex As Integer = 0
            ' Same scan as HighestPoint but keeps the smallest Z. An empty array also gives 0.0.
            firstround = True
            Do While currentvertex < Me.OuterBoundaries.Length
                If firstround = True Then
                    lowestValue = Me.OuterBoundaries(currentvertex + 2)
                    firstround = False
                ElseIf Me.OuterBoundaries(currentvertex + 2) < lowestValue Then
                    lowestValue = Me.OuterBoundaries(currentvertex + 2)
                End If
                currentvertex += numofCoordinates
            Loop

            Return lowestValue
        End Function

        ''' <summary>
        ''' Call this after OuterBoundaries is replaced or edited in place. It refreshes both the
        ''' box and the long hash, and Equals checks both first.
        ''' </summary>
        Public Sub RecalculateAABBs()
            Me._aabb = RecalculateAABBInternal(Me._longHashCode)
        End Sub

        ''' <summary>
        ''' Gets the normal vector for this face.
        ''' </summary>
        ''' <param name="normal"></param>
        ''' <returns></returns>
        Public Function TryGetNormal(ByRef normal As Vector3) As Boolean
            If Me.HasNormals Then
                ' Reads the normal stored with the first vertex (offsets 3 to 5), so the whole
                ' face takes its normal from its first point.
                normal = New Vector3(Me.OuterBoundaries(3), Me.OuterBoundaries(4), Me.OuterBoundaries(5))
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gets the Plane as Vector3-Object.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetPlaneVector() As Vector3
            ' Returns the position of the first vertex (offsets 0 to 2), whether or not normals
            ' are present.
            Dim result As New Vector3(Me.OuterBoundaries(0), Me.OuterBoundaries(1), Me.OuterBoundaries(2))
            Return result
        End Function

        ''' <summary>
        ''' Gets or sets the inner boundaries for this face.
        ''' </summary>
        Public Property InnerBoundaries() As List(Of Double())

        ''' <summary>
        ''' Gets the inner boundaries of this face as vector array.
        ''' </summary>
        ''' <param name="innerBoundariesArray"></param>
        ''' <param name="innerBoundariesSizesArray"></param>
        ''' <returns></returns>
        Public Function TryGetInnerBoundariesArray(ByRef innerBoundariesArray() As Double,
                                                   ByRef innerBoundariesSizesArray() As Long) As Boolean
            ' When there are no holes, the ByRef arguments are left untouched and False is
            ' returned.
            If InnerBoundaries.Count > 0 Then
                Dim counter As Integer = 0
                For Each innerBoundary In InnerBoundaries
                    ' Total number of doubles over all holes, normals included, which sizes the
                    ' concatenated result.
                    counter += innerBoundary.Count
                Next

                Dim result(counter - 1) As Double
                ' One entry per hole.
                Dim countList(InnerBoundaries.Count - 1) As Long
                Dim resultIndex As Integer = 0
                Dim innerBoundariesIndex As Integer = 0
                Dim pointCount As Integer = 0

                For Each boundaryPoints In InnerBoundaries
                    For i = 0 To boundaryPoints.Length - 1 Step +1
                        result(resultIndex) = boundaryPoints(i)
                        resultIndex += 1
                    Next
                    ' Point counts divide by 3 whatever HasNormals says. The sizes array holds
                    ' running totals, not per-hole counts. For example, holes of 12 and 9 values
                    ' give a 21-value result and sizes 4 and 7, so each entry marks where a hole
                    ' ends, counted in points.
                    pointCount += CInt(boundaryPoints.Length / 3)
                    countList(innerBoundariesIndex) = pointCount
                    innerBoundariesIndex += 1
                Next

                innerBoundariesArray = result
                innerBoundariesSizesArray = countList

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Gets the inner boundaries of this face as 2D vector array (normals are ignored). X1Y1X2Y2
        ''' </summary>
        ''' <param name="innerBoundariesArray"></param>
        ''' <param name="innerBoundariesSizesArray"></param>
        ''' <returns></returns>
        Public Function TryGetInnerBoundariesArray2D(ByRef innerBoundariesArray() As Double,
                                                     ByRef innerBoundariesSizesArray() As Long) As Boolean

            If InnerBoundaries.Count > 0 Then
                Dim counter As Integer = 0

                Dim numberOfValuesPerPoint As Integer = 0
                If HasNormals Then
                    numberOfValuesPerPoint = 6
                Else
                    numberOfValuesPerPoint = 3
                End If

                'calculate correct arraysize
                For Each InnerBoundary In InnerBoundaries
                    ' Two slots per vertex of each hole. With no normals, holes of 12 and 9 values
                    ' need 8 + 6 = 14 doubles.
                    counter += CInt(InnerBoundary.Count / numberOfValuesPerPoint * 2)
                Next
                Dim result(counter - 1) As Double

                Dim countList(InnerBoundaries.Count - 1) As Long
                Dim resultIndex As Integer = 0
                Dim innerBoundariesIndex As Integer = 0
                Dim pointCount As Integer = 0
                Dim currentIndex As Integer

                For Each boundary In InnerBoundaries
                    currentIndex = 0
                    ' Copies X and Y and steps by the stride, dropping Z and any normal.
                    Do While currentIndex < boundary.Length
                        result(resultIndex) = boundary(currentIndex)
                        resultIndex += 1
                        result(resultIndex) = boundary(currentIndex + 1)
                        resultIndex += 1
                        currentIndex += numberOfValuesPerPoint
                    Loop
                    ' Running point count that uses the stride. With the example above, the sizes
                    ' become 4 and 7.
                    pointCount += CInt(boundary.Length / numberOfValuesPerPoint)
                    countList(innerBoundariesIndex) = pointCount
                    innerBoundariesIndex += 1
                Next

                innerBoundariesArray = result
                innerBoundariesSizesArray = countList

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Gets the gross area which is equal to outer boundaries.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetGrossArea() As Double
            Return ActorHelper.GetConvexPolygonArea(OuterBoundaries, True, HasNormals)
        End Function

        ''' <summary>
        ''' Gets the net area which is equal to outer boundaries minus inner boundaries.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>Outerboundary - Innerboundary1 - Innerboundary2 - ... = netArea</remarks>
        Public Function GetNetArea() As Double
            Dim Area2, Area1 As Double
            ' Outer area minus the sum of all hole areas, each computed by the same helper with
            ' the same flags. The result equals GetGrossArea minus GetOpeningArea.
            Area1 = ActorHelper.GetConvexPolygonArea(OuterBoundaries, True, HasNormals)

            Area2 = 0.0
            For Each innerBoundary In InnerBoundaries
                Area2 += ActorHelper.GetConvexPolygonArea(innerBoundary, True, HasNormals)
            Next
            Return Area1 - Area2
        End Function

        ''' <summary>
        ''' Gets the opening area.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetOpeningArea() As Double
            ' Stays zero when there are no holes.
            Dim result As Double = 0
            For Each innerBoundary In InnerBoundaries
                result += ActorHelper.GetConvexPolygonArea(innerBoundary, True, HasNormals)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Gets the perimeter (without holes).
        ''' </summary>
        ''' <returns></returns>
        Public Function GetPerimeter() As Double
            Return ActorHelper.GetPolygonPerimeter(OuterBoundaries, True, HasNormals)
        End Function

        ''' <summary>
        ''' Scans the outer loop once, seeding all six extremes from the first vertex and widening
        ''' them for each later vertex. The hash is returned through the ByRef argument, so one pass
        ''' yields both.
        ''' </summary>
        Private Function RecalculateAABBInternal(ByRef hashCode As Long) As AxisAlignedBoundingBox
            Dim xmin As Double
            Dim ymin As Double
            Dim zmin As Double
            Dim xmax As Double
            Dim ymax As Double
            Dim zmax As Double

            Dim currentVertex As Integer = 0
            ' Reset first so an empty array yields a hash of 0.
            hashCode = 0
            Dim numOfCoordinates As Integer = 0
            If HasNormals Then
                numOfCoordinates = 6
            Else
                numOfCoordinates = 3
            End If

            Do While currentVertex < OuterBoundaries.Length
                ' Seeding from the first vertex means no sentinel start values are needed for the
                ' comparisons below.
                If currentVertex = 0 Then
                    xmin = OuterBoundaries(currentVertex)
                    ymin = OuterBoundaries(currentVertex + 1)
                    xmax = OuterBoundaries(currentVertex)
                    ymax = OuterBoundaries(currentVertex + 1)
                    zmin = OuterBoundaries(currentVertex + 2)
                    zmax = OuterBoundaries(currentVertex + 2)
                Else
                    If OuterBoundaries(currentVertex) < xmin Then
                        xmin = OuterBoundaries(currentVertex)
                    End If
                    If OuterBoundaries(currentVertex + 1) < ymin Then
                        ymin = OuterBoundaries(currentVertex + 1)
                    End If
                    If OuterBoundaries(currentVertex + 2) < zmin Then
                        zmin = OuterBoundaries(currentVertex + 2)
                    End If
                    If OuterBoundaries(currentVertex) > xmax Then
                        xmax = OuterBoundaries(currentVertex)
                    End If
                    If OuterBoundaries(currentVertex + 1) > ymax Then
                        ymax = OuterBoundaries(currentVertex + 1)
                    End If
                    If OuterBoundaries(currentVertex + 2) > zmax Then
                        zmax = OuterBoundaries(currentVertex + 2)
                    End If
                End If
                ' The hash is reassigned on each vertex, not combined, so after the loop it holds
                ' the XOR of the X, Y and Z hash codes of the last vertex only. Each Double hash
                ' is an Integer widened to Long.
                hashCode = OuterBoundaries(currentVertex).GetHashCode() Xor OuterBoundaries(currentVertex + 1).GetHashCode() Xor OuterBoundaries(currentVertex + 2).GetHashCode()
                currentVertex += numOfCoordinates
            Loop
            Return New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)
        End Function

        ''' <summary>
        ''' Compares three coordinate pairs after converting them from the model's length unit to
        ''' millimetres, and returns False if any pair differs by more than 10 ^ 7 millimetres. A
        ''' model without reference geometry counts as equal. When the unit cannot be converted to
        ''' millimetres, no pair is checked and the result stays True. The model argument must be a
        ''' Model, or DirectCast throws.
        ''' </summary>
        Private Shared Function DoubleEqualsDoubleWithEpsilon(model As Object, x1 As Double, x2 As Double, y1 As Double, y2 As Double, z1 As Double, z2 As Double) As Boolean
            Dim unit As Belritro.simplebim.Developer.Core.Units.LengthUnit
            Dim temp1 As Double
            Dim temp2 As Double
            Dim re As Boolean
            unit = Nothing
            temp1 = 0.0
            temp2 = 0.0
            re = True
            If DirectCast(model, Model).ReferenceGeometry Is Nothing Then Return True
            unit = DirectCast(DirectCast(DirectCast(model, Model).ReferenceGeometry, ReferenceGeometryBase).LengthUnit, Belritro.simplebim.Developer.Core.Units.LengthUnit)
            If Application.UnitUtility.CanConvertMeasureValue(unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre)) Then
                temp1 = Application.UnitUtility.ConvertMeasureValue(x1, unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre))
                temp2 = Application.UnitUtility.ConvertMeasureValue(x2, unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre))
                ' Each axis can clear re on its own, and a later axis never sets it back to True.
                If System.Math.Abs(temp1 - temp2) > 10 ^ 7 Then re = False
            End If
            If Application.UnitUtility.CanConvertMeasureValue(unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre)) Then
                temp1 = Application.UnitUtility.ConvertMeasureValue(y1, unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre))
                temp2 = Application.UnitUtility.ConvertMeasureValue(y2, unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre))
                If System.Math.Abs(temp1 - temp2) > 10 ^ 7 Then re = False
            End If
            If Application.UnitUtility.CanConvertMeasureValue(unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre)) Then
                temp1 = Application.UnitUtility.ConvertMeasureValue(z1, unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre))
                temp2 = Application.UnitUtility.ConvertMeasureValue(z2, unit, New Belritro.simplebim.Developer.Core.Units.LengthUnit(Belritro.simplebim.Developer.Core.Units.
                    DimensionalUnitName.Millimetre))
                If System.Math.Abs(temp1 - temp2) > 10 ^ 7 Then re = False
            End If
            Return re
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Uses only the length of the outer array, which stays consistent with Equals because
            ' Equals rejects differing lengths. Faces with the same number of values all share a
            ' hash value.
            Return Me.OuterBoundaries.Length.GetHashCode()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Nothing or a non-Face argument gives False rather than an exception.
            If obj Is Nothing OrElse Not (TypeOf obj Is Face) Then
                Return False
            Else
                Return Equals(DirectCast(obj, Face))
            End If
        End Function

        Public Overloads Function Equals(other As Face) As Boolean Implements IEquatable(Of Face).Equals
            ' Cheap checks come first: the cached long hash and the six box extremes must match,
            ' which assumes both faces have current caches. The exact coordinate comparison below
            ' then decides. Inner boundaries and HasNormals are not compared.
            If Me._longHashCode <> other.GetLongHashCode() Then Return False
            If Me._aabb.XMin <> other._aabb.XMin Then Return False
            If Me._aabb.YMin <> other._aabb.YMin Then Return False
            If Me._aabb.ZMin <> other._aabb.ZMin Then Return False
            If Me._aabb.XMax <> other._aabb.XMax Then Return False
            If Me._aabb.YMax <> other._aabb.YMax Then Return False
            If Me._aabb.ZMax <> other._aabb.ZMax Then Return False
            If Me.OuterBoundaries.Length <> other.OuterBoundaries.Length Then Return False

            Dim i As Integer = 0
            Do While i < Me.OuterBoundaries.Length
                ' Exact floating-point comparison with no tolerance, so values that differ in the
                ' last bit make the faces unequal.
                If Me.OuterBoundaries(i) <> other.OuterBoundaries(i) Then Return False
                i += 1
            Loop

            Return True
        End Function
    End Class
End Namespace
