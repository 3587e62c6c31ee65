Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region "Constants"

        ''' <summary>
        ''' DO NOT CHANGE THESE!
        ''' </summary>
        Private Const TRANSFORMED As Long = &H1
        ''' <summary>
        ''' Each flag holds its own bit, from &amp;H1 up to &amp;H8000, so flags can be joined with
        ''' Or and tested with And without overlap.
        ''' </summary>
        Private Const EQUAL_TO As Long = &H2
        Private Const NOT_EQUAL_TO As Long = &H4
        Private Const ALL_POSITIVES As Long = &H8
        Private Const ALL_NEGATIVES As Long = &H10
        Private Const ALL_ZEROS As Long = &H20
        Private Const ALL_X_AXIS_ORIENTED As Long = &H40
        Private Const ALL_Y_AXIS_ORIENTED As Long = &H80
        Private Const ALL_Z_AXIS_ORIENTED As Long = &H100
        Private Const ALL_NON_X_AXIS_ORIENTED As Long = &H200
        Private Const ALL_NON_Y_AXIS_ORIENTED As Long = &H400
        Private Const ALL_NON_Z_AXIS_ORIENTED As Long = &H800
        Private Const IGNORE_CASE As Long = &H1000
        Private Const TOP_MOST As Long = &H2000
        Private Const BOTTOM_MOST As Long = &H4000
        Private Const BACK_MOST As Long = &H8000

        Private Const ANGLE_EPSILON As Double = 0.1

        ''' <summary>
        ''' Direction codes are plain sequence numbers, not bits, so unlike the flags above they
        ''' cannot be combined with Or.
        ''' </summary>
        Private Const NONE As Long = 0
        Private Const X_POSITIVE As Long = 1
        Private Const X_NEGATIVE As Long = 2
        Private Const Y_POSITIVE As Long = 3
        Private Const Y_NEGATIVE As Long = 4
        Private Const Z_POSITIVE As Long = 5
        Private Const Z_NEGATIVE As Long = 6
        Private Const ALL_DIRECTIONS As Long = 7

#End Region

#Region "Variables"

        Private _parentActor As ReferenceGeometry.Actor3D

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Binds the helper to the actor whose surfaces are measured.
        ''' </summary>
        Friend Sub New(ByVal parentActor As ReferenceGeometry.Actor3D)

            _parentActor = parentActor

        End Sub

        ''' <summary>
        ''' No actor is set here, so every area method on this instance returns 0.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Sums the areas of the surfaces that GetXPositiveSurfaces selects for the named geometry.
        ''' The transformed, angle and equal arguments are passed through unchanged. Returns 0 when
        ''' there is no actor or the name is null or empty, because Exit Function leaves the Double
        ''' at its default. Surfaces of 2.5 and 4.0 give 6.5.
        ''' </summary>
        Public Function GetAreaXPositive(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim area As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetXPositiveSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                area += surface.GetArea()

            Next

            Return area

        End Function

        ''' <summary>
        ''' Same rules as GetAreaXPositive, using the surfaces that face negative X.
        ''' </summary>
        Public Function GetAreaXNegative(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim area As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetXNegativeSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                area += surface.GetArea()

            Next

            Return area

        End Function

        ''' <summary>
        ''' Same rules as GetAreaXPositive, using the surfaces that face positive Y.
        ''' </summary>
        Public Function GetAreaYPositive(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim area As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetYPositiveSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                area += surface.GetArea()

            Next

            Return area

        End Function

        ''' <summary>
        ''' Same rules as GetAreaXPositive, using the surfaces that face negative Y.
        ''' </summary>
        Public Function GetAreaYNegative(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim area As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetYNegativeSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                area += surface.GetArea()

            Next

            Return area

        End Function

        ''' <summary>
        ''' Same rules as GetAreaXPositive, using the surfaces that face positive Z.
        ''' </summary>
        Public Function GetAreaZPositive(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim area As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetZPositiveSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                area += surface.GetArea()

            Next

            Return area

        End Function

        ''' <summary>
        ''' Same rules as GetAreaXPositive, using the surfaces that face negative Z.
        ''' </summary>
        Public Function GetAreaZNegative(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim area As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetZNegativeSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                area += surface.GetArea()

            Next

            Return area

        End Function

        ''' <summary>
        ''' Returns the area of the single biggest surface of the named geometry. It always reads
        ''' untransformed surfaces because False is passed to GetSurfaces. Returns 0 when there is
        ''' no actor, the name is null or empty, or there are no surfaces. For areas 3.0, 7.5 and
        ''' 7.5 the result is 7.5.
        ''' </summary>
        Public Function GetLargestSurfaceArea(ByVal geometryName As String) As Double

            Dim first As Boolean = True

            Dim largestArea As Double = 0

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            Dim area As Double = 0

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = _parentActor.GetSurfaces(False, geometryName)

            For Each surface In surfaces

                area = 0

                ' The first surface seeds the maximum, so the result always comes from a real
                ' surface area rather than the starting 0.
                If first Then

                    largestArea = surface.GetArea()

                    first = False

                Else

                    area = surface.GetArea()

                    If area > largestArea Then largestArea = area

                End If

            Next

            surfaces = Nothing

            Return largestArea

        End Function

        ''' <summary>
        ''' Sums the topmost surface areas. Returns 0 when there is no actor, the name is null or
        ''' empty, or no surfaces are found.
        ''' </summary>
        Public Function GetTopMostSurfacesArea(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim sum As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetTopMostSurfaces(transformed, geometryName, angle, equal)

            sum = 0

            If surfaces.Count > 0 Then

                For Each surface In surfaces

                    sum += surface.GetArea()

                Next

                Return sum

            Else

                ' NONE is the direction code 0 widened to Double, so an empty result reads as 0.0.
                ' Changing NONE would change this return value.
                Return NONE

            End If

        End Function

        ''' <summary>
        ''' Same rules as GetTopMostSurfacesArea, using the bottommost surfaces.
        ''' </summary>
        Public Function GetBottomMostSurfacesArea(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            Dim sum As Double = 0

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetBottomMostSurfaces(transformed, geometryName, angle, equal)

            If surfaces.Count > 0 Then

                For Each surface In surfaces

                    sum += surface.GetArea()

                Next

                Return sum

            Else

                Return 0

            End If

        End Function

        ''' <summary>
        ''' Returns the area of one surface, not a sum. Returns 0 when there is no actor, the name
        ''' is null or empty, or no leftmost surface is found.
        ''' </summary>
        Public Function GetLeftMostSurfaceArea(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim surface As ReferenceGeometry.Surface

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surface = GetLeftMostSurface(transformed, geometryName, angle, equal)

            If surface Is Nothing Then Exit Function

            Return surface.GetArea()

        End Function

        ''' <summary>
        ''' Same rules as GetLeftMostSurfaceArea, using the rightmost surface.
        ''' </summary>
        Public Function GetRightMostSurfaceArea(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim surface As ReferenceGeometry.Surface

            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surface = GetRightMostSurface(transformed, geometryName, angle, equal)

            If surface Is Nothing Then Exit Function

            Return surface.GetArea()

        End Function

#End Region

    End Class

End Namespace
