' Sums or picks surface areas of the Actor3D held in mParentActor, by direction (X, Y, Z, positive
' and negative), by extreme (topmost, bottommost, leftmost, rightmost) or by size (largest). Each
' area method first checks mParentActor and returns 0.0 when it is Nothing. Otherwise it asks a
' matching selection method for the surfaces and totals Surface.GetArea over them. The
' transformed, geometryName, angle and equal parameters pass unchanged to those selection methods,
' so their meaning is set there. mParentActor is the only field here, and it must be set before
' any method can return a nonzero area.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
''' <summary>
''' Klasse zur Behandlung von geometrischen Problemstellungen für einen ReferenceGeometry.Actor3D
''' </summary>
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Leaves mParentActor as Nothing, so every area method returns 0.0 until the actor is set.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Read by every area method. When it is Nothing, each method returns 0.0 without calling any
    ''' surface selection.
    ''' </summary>
    Private mParentActor As Actor3D

#Region "Methods"

    Public Function GetAreaXPositive(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

        Dim surfaces As List(Of Surface)
        Dim totalArea As Double

        'test for null
        If Not mParentActor Is Nothing Then

            ' The result is a plain sum. For example, surfaces of 2.0, 3.5 and 1.5 give 7.0, and
            ' an empty list gives 0.0.
            surfaces = GetXPositiveSurfaces(transformed, geometryName, angle, equal)

            For Each surface As Surface In surfaces
                totalArea += surface.GetArea()
            Next

            ' Assigning to the function name sets the return value, so the final Return hands back
            ' this same total.
            GetAreaXPositive = totalArea

        Else
            GetAreaXPositive = 0.0
            ' Exit Function returns whatever was last assigned to the function name, here 0.0.
            Exit Function
        End If

        Return GetAreaXPositive

    End Function

    ''' <summary>
    ''' Same pattern as GetAreaXPositive, with the surfaces taken from GetXNegativeSurfaces.
    ''' </summary>
    Public Function GetAreaXNegative(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

        Dim surfaces As List(Of Surface)
        Dim totalArea As Double

        'test for null
        If Not mParentActor Is Nothing Then

            surfaces = GetXNegativeSurfaces(transformed, geometryName, angle, equal)

            For Each surface As Surface In surfaces
                totalArea += surface.GetArea()
            Next

            GetAreaXNegative = totalArea

        Else
            GetAreaXNegative = 0.0
            Exit Function
        End If

        Return GetAreaXNegative

    End Function


    ''' <summary>
    ''' Same pattern as GetAreaXPositive, with the surfaces taken from GetYPositiveSurfaces.
    ''' </summary>
    Public Function GetAreaYPositive(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

        Dim surfaces As List(Of Surface)
        Dim totalArea As Double

        'test for null
        If Not mParentActor Is Nothing Then

            surfaces = GetYPositiveSurfaces(transformed, geometryName, angle, equal)

            For Each surface As Surface In surfaces
                totalArea += surface.GetArea()
            Next

            GetAreaYPositive = totalArea

        Else
            GetAreaYPositive = 0.0
            Exit Function
        End If

        Return GetAreaYPositive

    End Function

    ''' <summary>
    ''' The only area method that also hands back its surfaces. surfacesResult is written only on
    ''' the non-null path. When mParentActor is Nothing, the caller's variable keeps its prior value
    ''' and 0.0 is returned.
    ''' </summary>
    Public Function GetAreaYNegative(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean, ByRef surfacesResult As List(Of Surface)) As Double
        Dim surfaces As List(Of Surface)
        Dim totalArea As Double

        'test for null
        If Not mParentActor Is Nothing Then

            surfaces = GetYNegativeSurfaces(transformed, geometryName, angle, equal)

            For Each surface As Surface In surfaces
                totalArea += surface.GetArea()
            Next

            ' Gives the caller the same list that was summed, so the contributing surfaces can be
            ' inspected without a second selection.
            surfacesResult = surfaces

            Return totalArea

        Else
            GetAreaYNegative = 0.0
            Exit Function
        End If

    End Function


    ''' <summary>
    ''' Same pattern as GetAreaXPositive, with the surfaces taken from GetZPositiveSurfaces.
    ''' </summary>
    Public Function GetAreaZPositive(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double
        Dim surfaces As List(Of Surface)
        Dim totalArea As Double

        'test for null
        If Not mParentActor Is Nothing Then

            surfaces = GetZPositiveSurfaces(transformed, geometryName, angle, equal)

            For Each surface As Surface In surfaces
                totalArea += surface.GetArea()
            Next

            GetAreaZPositive = totalArea

        Else
            GetAreaZPositive = 0.0
            Exit Function
        End If

        Return GetAreaZPositive
    End Function


    ''' <summary>
    ''' Same pattern as GetAreaXPositive, with the surfaces taken from GetZNegativeSurfaces.
    ''' </summary>
    Public Function GetAreaZNegative(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double
        Dim surfaces As List(Of Surface)
        Dim totalArea As Double

        'test for null
        If Not mParentActor Is Nothing Then

            surfaces = GetZNegativeSurfaces(transformed, geometryName, angle, equal)

            For Each surface As Surface In surfaces
                totalArea += surface.GetArea()
            Next

            GetAreaZNegative = totalArea

        Else
            GetAreaZNegative = 0.0
            Exit Function
        End If

        Return GetAreaZNegative

    End Function

    ''' <summary>
    ''' Die Grösse der grössten Einzelfläche 
    ''' </summary>
    Public Function GetLargestSurfaceArea(ByVal geometryName As String) As Double
        Dim surfaces As List(Of Surface)
        Dim totalArea As Double
        Dim maximumArea As Double
        Dim firstTime As Boolean

        firstTime = True
        maximumArea = 0.0
        totalArea = 0.0

        'test for null
        If Not mParentActor Is Nothing Then

            ' Takes surfaces straight from the actor, not through a direction filter, so no angle
            ' or equal criterion applies. Only geometryName narrows the selection.
            surfaces = mParentActor.GetSurfaces(False, True, geometryName)

            For Each surface As Surface In surfaces
                totalArea = 0.0
                ' The first surface seeds the maximum, so the result does not depend on the 0.0
                ' start value. Areas 3.0, 7.0 and 5.0 give 3.0, then 7.0, and the maximum stays at
                ' 7.0. An empty list leaves the result at 0.0.
                If firstTime Then
                    maximumArea = surface.GetArea()
                    firstTime = False
                Else
                    totalArea = surface.GetArea()
                    If maximumArea < totalArea Then
                        maximumArea = totalArea
                    End If
                End If

            Next

            ' Releases the reference to the list once the maximum is known. The result does not
            ' depend on it.
            surfaces = Nothing

            GetLargestSurfaceArea = maximumArea

        Else
            GetLargestSurfaceArea = 0.0
            Exit Function
        End If

        Return maximumArea

    End Function

    ''' <summary>
    ''' Totals the areas of the surfaces chosen by GetTopMostSurfaces, rather than picking a single
    ''' surface.
    ''' </summary>
    Public Function GetTopMostSurfacesArea(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double
        Dim surfaces As List(Of Surface)
        Dim totalArea As Double

        totalArea = 0.0

        'test for null
        If Not mParentActor Is Nothing Then

            surfaces = GetTopMostSurfaces(transformed, geometryName, angle, equal)

            ' An empty selection returns 0.0 early, which is the same value the loop would give.
            If surfaces.Count > 0 Then

                For Each surface As Surface In surfaces
                    totalArea += surface.GetArea()
                Next

                GetTopMostSurfacesArea = totalArea

            Else
                GetTopMostSurfacesArea = 0.0
                Exit Function
            End If

        Else
            GetTopMostSurfacesArea = 0.0
            Exit Function
        End If

        Return totalArea

    End Function
    ''' <summary>
    ''' Mirrors GetTopMostSurfacesArea, with the surfaces taken from GetBottomMostSurfaces.
    ''' </summary>
    Public Function GetBottomMostSurfacesArea(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double
        Dim surfaces As List(Of Surface)
        Dim totalArea As Double

        totalArea = 0.0

        'test for null
        If Not mParentActor Is Nothing Then

            surfaces = GetBottomMostSurfaces(transformed, geometryName, angle, equal)

            If surfaces.Count > 0 Then

                For Each surface As Surface In surfaces
                    totalArea += surface.GetArea()
                Next

                GetBottomMostSurfacesArea = totalArea

            Else
                GetBottomMostSurfacesArea = 0.0
                Exit Function
            End If

        Else
            GetBottomMostSurfacesArea = 0.0
            Exit Function
        End If

        Return totalArea

    End Function


    ''' <summary>
    ''' Die Grösse der Linken Fläche 
    ''' </summary>
    Public Function GetLeftMostSurfaceArea(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double
        ' Unlike the summing methods, this one works with a single surface and returns its area
        ' alone.
        Dim surface As Surface

        If Not mParentActor Is Nothing Then

            surface = GetLeftMostSurface(transformed, geometryName, angle, equal)

        Else
            GetLeftMostSurfaceArea = 0.0
            Exit Function
        End If

        ' GetLeftMostSurface may yield Nothing, for example when no surface fits the criteria.
        ' That case returns 0.0 instead of calling GetArea.
        If Not surface Is Nothing Then


            GetLeftMostSurfaceArea = surface.GetArea()

        Else
            GetLeftMostSurfaceArea = 0.0
            Exit Function
        End If

        Return GetLeftMostSurfaceArea

    End Function


    ''' <summary>
    ''' Die Grösse der rechten Fläche 
    ''' </summary>
    Public Function GetRightMostSurfaceArea(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double
        ' Mirrors GetLeftMostSurfaceArea, with the surface taken from GetRightMostSurface.
        Dim surface As Surface

        'test for null
        If Not mParentActor Is Nothing Then

            surface = GetRightMostSurface(transformed, geometryName, angle, equal)

        Else
            GetRightMostSurfaceArea = 0.0
            Exit Function
        End If

        ' A Nothing surface gives 0.0, so callers cannot tell "no matching surface" apart from a
        ' zero area.
        If Not surface Is Nothing Then


            GetRightMostSurfaceArea = surface.GetArea()

        Else
            GetRightMostSurfaceArea = 0.0
            Exit Function
        End If

        Return GetRightMostSurfaceArea

    End Function


#End Region

End Class
End Namespace
