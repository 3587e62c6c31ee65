#Region " Imports "

Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Math.[Double]

#End Region ' Imports

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region " Fields "

        Private Const SizeDouble As Long = 32

#End Region ' Fields

#Region " Public Functions "

        ''' <summary>
        '''   Gets the summed area of all vertical surfaces.</summary>
        ''' <param name="geometryName">The name of the <see cref="Geometry3D" /> to look up.</param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetVerticalSurfaceArea(geometryName As String) _
            As Double

            ' A missing geometry and a geometry without vertical surfaces both give 0.0, so
            ' callers cannot tell the two cases apart from the result.
            If Not mActor.HasNamedGeometry(geometryName) Then Return 0.0R

            Dim area As Double = 0.0R
            ' Surfaces are taken untransformed (False), so the sum is in the geometry's local
            ' space.
            Dim vSurfaces = GetVerticalSurfaces(False, geometryName)
            If vSurfaces IsNot Nothing AndAlso vSurfaces.Count > 0 Then

                For Each surface In vSurfaces

                    area += surface.GetArea

                Next

                Return area

            End If

            Return 0.0R

        End Function

        '''-----------------------------------------------------------
        ''' <summary>
        '''   Finds all topmost <see cref="Surface" />-objects.</summary>
        ''' <param name="transformed">
        ''' If set to <c>True</c> the returned <see cref="Surface"/> will be already transformed (Local to World-Space).</param>
        ''' <param name="geometryName">The name of the <see cref="Geometry3D" /> to look up.</param>
        ''' <param name="angle">
        '''   The deviation angle, provides the range for the <c> normal </c> of a <see cref="Surface"/>, relative to the normalized Z-Axis.</param>
        ''' <param name="equal">
        ''' If <c>True</c> the specified <c>angle</c> parameter specifies an inclusive range for Z Axis.</param>
        ''' <returns>List(Of Surface)</returns>
        '''-----------------------------------------------------------
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetTopMostSurfaces(transformed As Boolean, geometryName As String,
                                           angle As Double, equal As Boolean) As List(Of Surface)

            Dim result As New List(Of Surface)
            Dim localSrf As Surface = Nothing

            Dim first = True

            ' A missing geometry returns Nothing, while an existing geometry with no matching
            ' surfaces returns an empty list. Callers must handle both.
            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            Dim surfaces = GetZPositiveSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                If first Then

                    localSrf = surface
                    result.Add(localSrf)

                    first = False

                Else

                    ' Ties use exact Double equality, so two faces whose ZMax differs only by
                    ' rounding count as different heights. Surfaces lower than the current maximum
                    ' are skipped. Example: ZMax values 3, 5, 5 give a list of the two surfaces at
                    ' 5.
                    If localSrf.GetZMax() = surface.GetZMax() Then

                        'Same ZMax -> Note that there can be more surfaces having the same ZMax

                        result.Add(surface)

                    ElseIf localSrf.GetZMax() < surface.GetZMax() Then

                        'Found Surface with greater ZMax -> set localSrf to current one.

                        result.Clear()
                        localSrf = surface
                        result.Add(localSrf)

                    End If

                End If

            Next

            Return result

        End Function

        '''-----------------------------------------------------------
        ''' <summary>
        '''   Finds the bottom most <see cref="Surface"/>-object.</summary>
        ''' <param name="transformed">
        ''' If set to <c>True</c> the returned <see cref="Surface"/> will be already transformed (Local to World-Space).</param>
        ''' <param name="geometryName">The name of the <see cref="Geometry3D" /> to look up.</param>
        ''' <param name="angle">
        '''   The deviation angle, provides the range for the <c> normal </c> of a <see cref="Surface"/>, relative to the normalized Z-Axis.</param>
        ''' <param name="equal">
        ''' If <c>True</c> the specified <c>angle</c> parameter specifies an inclusive range for Z Axis.</param>
        '''-----------------------------------------------------------
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetBottomMostSurfaces(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) _
            As List(Of Surface)

            Dim result As New List(Of Surface)
            Dim localSrf As Surface = Nothing

            Dim first = True

            ' A missing geometry returns Nothing, while an existing geometry with no matching
            ' surfaces returns an empty list.
            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            Dim surfaces = GetZNegativeSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                If first Then

                    localSrf = surface
                    result.Add(localSrf)

                    first = False

                Else

                    ' This mirrors GetTopMostSurfaces using ZMin. Only exactly equal minima are
                    ' kept together. Example: ZMin values 2, 0, 0 give the two surfaces at 0.
                    If localSrf.GetZMin() = surface.GetZMin() Then

                        'Same ZMin -> Note that there can be more surfaces having the same ZMin

                        result.Add(surface)

                    ElseIf localSrf.GetZMin() > surface.GetZMin() Then

                        'Found Surface with smaller ZMin -> set localSrf to current one.

                        result.Clear()
                        localSrf = surface
                        result.Add(localSrf)

                    End If

                End If

            Next

            Return result

        End Function

        '''-----------------------------------------------------------
        ''' <summary>
        '''   Finds the left most <see cref="Surface"/>-object.</summary>
        ''' <param name="transformed">
        ''' If set to <c>True</c> the returned <see cref="Surface"/> will be already transformed (Local to World-Space).</param>
        '''   <param name="geometryName">The name of the <see cref="Geometry3D" /> to look up.</param>
        '''   <param name="angle">
        '''     The deviation angle, provides the range for the <c>normal</c> of a <see cref="Surface"/>, relative to the normalized Y-Axis.</param>
        '''   <param name="equal">
        '''     If <c>True</c> the specified <c>angle</c> parameter specifies an inclusive range for Y Axis.</param>
        '''-----------------------------------------------------------
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetLeftMostSurface(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) _
            As Surface

            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            Dim result As Surface = Nothing
            Dim first = True

            Dim surfaces = GetYNegativeSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                ' On the first pass the comparison below checks the surface against itself and
                ' changes nothing. The result stays Nothing if there are no candidates.
                If first Then
                    result = surface
                    first = False
                End If

                ' The strict comparison keeps the earliest surface when several share the smallest
                ' XMin.
                If result.GetXMin() > surface.GetXMin() Then
                    result = surface
                End If

            Next

            Return result

        End Function

        '''-----------------------------------------------------------
        ''' <summary>
        '''   Finds the right most <see cref="Surface"/>.</summary>
        ''' <param name="transformed">
        ''' If set to <c>True</c> the returned <see cref="Surface"/> will be already transformed (Local to World-Space).</param>
        ''' <param name="geometryName">The name of the <see cref="Geometry3D" /> to look up.</param>
        ''' <param name="angle">
        '''   The deviation angle, provides the range for the <c>normal</c> of a <see cref="Surface"/>, relative to the normalized Y-Axis.</param>
        ''' <param name="equal">
        '''   If <c>True</c> the specified <c>angle</c> parameter specifies an inclusive range for Y Axis.</param>
        '''-----------------------------------------------------------
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetRightMostSurface(transformed As Boolean, geometryName As String, angle As Double,
                                            equal As Boolean) As Surface

            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            Dim result As Surface = Nothing
            Dim first = True

            Dim surfaces = GetYPositiveSurfaces(transformed, geometryName, angle, equal)

            For Each surface In surfaces

                If first Then
                    result = surface
                    first = False
                End If

                ' The strict comparison keeps the earliest surface when several share the largest
                ' XMax.
                If result.GetXMax() < surface.GetXMax() Then
                    result = surface
                End If

            Next

            Return result

        End Function

        ''' <summary>
        ''' Returns the surface with the greatest area from the untransformed surfaces, or Nothing
        ''' when there are none. On equal areas the earliest surface is kept.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetLargestSurface(geometryName As String) As Surface

            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            Dim result As Surface = Nothing
            Dim first = True

            Dim surfaces = mActor.GetSurfaces(False, geometryName)
            Dim area = 0.0
            Dim maxArea As Double = 0.0

            For Each surface In surfaces

                area = 0.0

                If first Then
                    result = surface
                    ' The first surface seeds maxArea even if its area is 0, so a zero-area first
                    ' surface can still be the result.
                    maxArea = result.GetArea()
                    first = False
                Else
                    area = surface.GetArea()
                    If maxArea < area Then
                        result = surface
                        maxArea = area
                    End If
                End If

            Next

            Return result

        End Function



        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetXPositiveSurfaces(transformed As Boolean, geometryName As String, angle As Double,
                                             equal As Boolean) As List(Of Surface)

            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            Dim cosAngle As Double
            Dim result As New List(Of Surface)

            ' The angle is given in degrees and is passed on as its cosine. For example, 0 degrees
            ' gives 1.0 and 60 degrees gives 0.5.
            cosAngle = System.Math.Cos(Matrix4.Deg2rad(angle))
            result = GetSurfacesInDirection(Axis.XPositive, cosAngle, equal, transformed, geometryName)

            Return result

        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetXNegativeSurfaces(transformed As Boolean, geometryName As String, angle As Double,
                                             equal As Boolean) As List(Of Surface)

            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            Dim cosAngle As Double
            Dim result As New List(Of Surface)

            ' Same as GetXPositiveSurfaces, but along the negative X axis.
            cosAngle = System.Math.Cos(Matrix4.Deg2rad(angle))
            result = GetSurfacesInDirection(Axis.XNegative, cosAngle, equal, transformed, geometryName)

            Return result

        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetYPositiveSurfaces(transformed As Boolean, geometryName As String, angle As Double,
                                             equal As Boolean) As List(Of Surface)

            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            Dim cosAngle As Double
            Dim result As New List(Of Surface)

            ' Same as GetXPositiveSurfaces, but along the positive Y axis. GetRightMostSurface
            ' uses this list as its candidates.
            cosAngle = System.Math.Cos(Matrix4.Deg2rad(angle))
            result = GetSurfacesInDirection(Axis.YPositive, cosAngle, equal, transformed, geometryName)

            Return result

        End Function

#End Region ' Public Functions

    End Class

End Namespace
