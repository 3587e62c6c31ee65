' Sorts the surfaces of one of the actor's named geometries by how closely their normals line up
' with a coordinate axis. Each public method first checks that m_Actor3D has the named geometry,
' then gets its surfaces through GetSurfaces and tests each surface's normals with one of the
' private comparison helpers. Threshold angles are converted to cosines, so comparing the absolute
' value of one normal component with that cosine compares, for a unit normal, the normal's angle
' to the axis. A surface is kept as soon as one of its eligible normals passes, and it is added at
' most once.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' The actor that every public method here queries; it is dereferenced without a null check, so
    ''' it must be assigned before any of these methods runs.
    ''' </summary>
    Dim m_Actor3D As Actor3D
#Region "Get surfaces"


    ''' <summary>
    ''' Finds all surfaces that are perpendicular to a given axis with regards to a given threshold angle
    ''' </summary>
    ''' <param name="angle">Threshold angle in degrees</param>
    ''' <param name="equal">Angle should be checked for equality</param>
    ''' <returns>All surfaces perpendicular to a given axis with regards to a given threshold angle</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function GetYNegativeSurfaces(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As List(Of Surface)
        ' An unknown geometry name yields Nothing rather than an empty list, so callers must
        ' handle both results.
        If Not m_Actor3D.HasNamedGeometry(geometryName) Then
            Return Nothing
        End If

        Dim surfaces As New List(Of Surface)

        ' The threshold becomes a cosine; for example 30 degrees gives about 0.866, so with equal
        ' False a normal matches only when Yn is negative and |Yn| exceeds 0.866, i.e. it lies
        ' within 30 degrees of -Y.
        Dim a As Double = System.Math.Cos(Matrix4.Deg2rad(angle))
        surfaces = FindSurfaces(Axis.YNegative, a, equal, transformed, geometryName)

        Return surfaces
    End Function

    ''' <summary>
    ''' Finds all surfaces that are perpendicular to a given axis with regards to a given threshold angle
    ''' </summary>
    ''' <param name="angle">Threshold angle in degrees</param>
    ''' <param name="equal">Angle should be checked for equality</param>
    ''' <returns>All surfaces perpendicular to a given axis with regards to a given threshold angle</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function GetZNegativeSurfaces(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As List(Of Surface)
        If Not m_Actor3D.HasNamedGeometry(geometryName) Then
            Return Nothing
        End If

        Dim surfaces As New List(Of Surface)

        ' Same conversion as the Y variant; 45 degrees gives about 0.7071, so a normal must point
        ' downward with |Zn| at or above (equal True) or strictly above (equal False) that value.
        Dim a As Double = System.Math.Cos(Matrix4.Deg2rad(angle))
        surfaces = FindSurfaces(Axis.ZNegative, a, equal, transformed, geometryName)

        Return surfaces
    End Function


    ''' <summary>
    ''' Get horizontal surfaces (Normals Z>0 and Z<0)
    ''' </summary>
    ''' <returns>Horizontal surfaces</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function GetHorizontalSurfaces(ByVal transformed As Boolean, ByVal geometryName As String) As List(Of Surface)
        If Not m_Actor3D.HasNamedGeometry(geometryName) Then
            Return Nothing
        End If
        Dim hSurfaces As New List(Of Surface)
        ' A fixed 45 degrees splits horizontal from vertical; GetVerticalSurfaces uses the same
        ' value, so the two classify a single normal in complementary ways.
        Dim thresholdAngle As Double = 45

        ' For a unit normal, |Zn| of at least about 0.7071 means it leans no more than 45 degrees
        ' from the Z axis, which is what makes its surface horizontal here.
        Dim cos45 As Double = System.Math.Cos(Matrix4.Deg2rad(thresholdAngle))

        Dim surfaces As New List(Of Surface)
        Dim allSurfaces As List(Of Surface)

        allSurfaces = Me.m_Actor3D.GetSurfaces(transformed, geometryName)
        For Each currentSurface As Surface In allSurfaces
            Dim norm = currentSurface.GetNormals
            Dim bParallel As Boolean = False
            If norm.Count > 0 Then
                ' Only normals whose entry in the map holds more than two items are tested; unlike
                ' FindSurfaces there is no exception for single-triangle surfaces, so such a
                ' surface can only qualify through a normal with more than two items.
                For Each n As VertexNormal3D In norm.Keys
                    If norm(n).Count > 2 Then
                        ' ZPositive accepts Zn >= 0 and ZNegative accepts Zn <= 0, so together
                        ' they reduce to |Zn| >= cos45; a normal (0, 0.6, 0.8) has |Zn| 0.8 and
                        ' marks the surface horizontal.
                        If FindSurface(Axis.ZPositive, cos45, n) Then
                            bParallel = True
                            Exit For
                        End If
                        If FindSurface(Axis.ZNegative, cos45, n) Then
                            bParallel = True
                            Exit For
                        End If
                        If bParallel Then
                            Exit For
                        End If
                    End If
                Next
            End If
            ' bParallel is reset for each surface, so one qualifying normal adds the surface once
            ' no matter how many others also match.
            If bParallel Then
                hSurfaces.Add(currentSurface)
            End If
        Next
        Return hSurfaces
    End Function

    ''' <summary>
    ''' Get vertical surfaces (Normals Z>0 and Z<0)
    ''' </summary>
    ''' <returns>Vertical surfaces</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function GetVerticalSurfaces(ByVal transformed As Boolean, ByVal geometryName As String) As List(Of Surface)
        If Not m_Actor3D.HasNamedGeometry(geometryName) Then
            Return Nothing
        End If
        Dim thresholdAngle As Double = 45
        Dim vSurfaces As New List(Of Surface)

        ' Uses the same cosine as GetHorizontalSurfaces, but with a strict comparison, so a normal
        ' exactly at 45 degrees counts as horizontal and not vertical.
        Dim cos45 As Double = System.Math.Cos(Matrix4.Deg2rad(thresholdAngle))

        Dim surfaces As New List(Of Surface)
        Dim allSurfaces As List(Of Surface)

        allSurfaces = Me.m_Actor3D.GetSurfaces(transformed, geometryName)
        For Each currentSurface As Surface In allSurfaces
            Dim norm = currentSurface.GetNormals
            Dim bParallel As Boolean = False
            If norm.Count > 0 Then
                For Each n As VertexNormal3D In norm.Keys
                    If norm(n).Count > 2 Then
                        ' As with the horizontal test, the two signs cover every normal, leaving
                        ' |Zn| < cos45; a normal (1, 0, 0) has Zn 0 and marks the surface
                        ' vertical. A surface with both steep and flat eligible normals can appear
                        ' in both result lists.
                        If FindSurfaceSmaller(Axis.ZPositive, cos45, n) Then
                            bParallel = True
                            Exit For
                        End If
                        If FindSurfaceSmaller(Axis.ZNegative, cos45, n) Then
                            bParallel = True
                            Exit For
                        End If
                        If bParallel Then
                            Exit For
                        End If
                    End If
                Next
            End If
            If bParallel Then
                vSurfaces.Add(currentSurface)
            End If
        Next
        Return vSurfaces
    End Function


    ''' <summary>
    ''' Shared filter for the signed-axis public methods; angle arrives already converted to a
    ''' cosine. equal selects FindSurface (sign and magnitude inclusive) or FindSurfaceLarge (both
    ''' strict, so a zero component never matches either direction).
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfaces(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal equal As Boolean, ByVal transformed As Boolean, ByVal geometryName As String) As List(Of Surface)
        Dim surfaces As New List(Of Surface)
        Dim allSurfaces As List(Of Surface) = Me.m_Actor3D.GetSurfaces(transformed, geometryName)

        For Each currentSurface As Surface In allSurfaces
            Dim norm = currentSurface.GetNormals
            Dim bParallel As Boolean = False
            If norm.Count > 0 Then
                For Each n As VertexNormal3D In norm.Keys
                    ' Surfaces with at most one triangle skip the item-count filter so a lone
                    ' triangle can still match; all other surfaces need a normal with more than
                    ' two items to be tested.
                    If currentSurface.Triangles.Count <= 1 OrElse norm(n).Count > 2 Then
                        If equal Then
                            If FindSurface(surfaceAxis, angle, n) Then
                                bParallel = True
                                Exit For
                            End If
                        Else
                            If FindSurfaceLarge(surfaceAxis, angle, n) Then
                                bParallel = True
                                Exit For
                            End If
                        End If
                        If bParallel Then
                            Exit For
                        End If
                    End If
                Next
            End If
            If bParallel Then
                surfaces.Add(currentSurface)
            End If
        Next
        Return surfaces
    End Function





    ''' <summary>
    ''' Strict test: the component must have the axis's sign and a magnitude above the cosine. With
    ''' a threshold of 0 degrees the cosine is 1, which a unit normal's component cannot exceed, so
    ''' nothing matches. An axis value outside the six handled cases falls through to False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfaceLarge(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        If surfaceAxis = Axis.XPositive Then
            If normal.Xn > 0 AndAlso System.Math.Abs(normal.Xn) > angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.XNegative Then
            If normal.Xn < 0 AndAlso System.Math.Abs(normal.Xn) > angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.YPositive Then
            If normal.Yn > 0 AndAlso System.Math.Abs(normal.Yn) > angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.YNegative Then
            If normal.Yn < 0 AndAlso System.Math.Abs(normal.Yn) > angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.ZPositive Then
            If normal.Zn > 0 AndAlso System.Math.Abs(normal.Zn) > angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.ZNegative Then
            If normal.Zn < 0 AndAlso System.Math.Abs(normal.Zn) > angle Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Inclusive test used when equal is True and for horizontal surfaces: a component equal to the
    ''' cosine matches, and a zero component passes the sign check for both the positive and
    ''' negative direction of an axis.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurface(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        If surfaceAxis = Axis.XPositive Then
            If normal.Xn >= 0 AndAlso System.Math.Abs(normal.Xn) >= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.XNegative Then
            If normal.Xn <= 0 AndAlso System.Math.Abs(normal.Xn) >= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.YPositive Then
            If normal.Yn >= 0 AndAlso System.Math.Abs(normal.Yn) >= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.YNegative Then
            If normal.Yn <= 0 AndAlso System.Math.Abs(normal.Yn) >= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.ZPositive Then
            If normal.Zn >= 0 AndAlso System.Math.Abs(normal.Zn) >= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.ZNegative Then
            If normal.Zn <= 0 AndAlso System.Math.Abs(normal.Zn) >= angle Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the component has the axis's sign (zero allowed) but its magnitude is strictly
    ''' below the cosine, i.e. the normal lies more than the threshold angle away from that axis;
    ''' GetVerticalSurfaces relies on this.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfaceSmaller(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        If surfaceAxis = Axis.XPositive Then
            If normal.Xn >= 0 AndAlso System.Math.Abs(normal.Xn) < angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.XNegative Then
            If normal.Xn <= 0 AndAlso System.Math.Abs(normal.Xn) < angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.YPositive Then
            If normal.Yn >= 0 AndAlso System.Math.Abs(normal.Yn) < angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.YNegative Then
            If normal.Yn <= 0 AndAlso System.Math.Abs(normal.Yn) < angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.ZPositive Then
            If normal.Zn >= 0 AndAlso System.Math.Abs(normal.Zn) < angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.ZNegative Then
            If normal.Zn <= 0 AndAlso System.Math.Abs(normal.Zn) < angle Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same as FindSurfaceSmaller except that a magnitude exactly equal to the cosine also returns
    ''' True, so a normal lying exactly at the threshold angle matches.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfaceSmallerOrEqual(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        If surfaceAxis = Axis.XPositive Then
            If normal.Xn >= 0 AndAlso System.Math.Abs(normal.Xn) <= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.XNegative Then
            If normal.Xn <= 0 AndAlso System.Math.Abs(normal.Xn) <= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.YPositive Then
            If normal.Yn >= 0 AndAlso System.Math.Abs(normal.Yn) <= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.YNegative Then
            If normal.Yn <= 0 AndAlso System.Math.Abs(normal.Yn) <= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.ZPositive Then
            If normal.Zn >= 0 AndAlso System.Math.Abs(normal.Zn) <= angle Then
                Return True
            End If
        ElseIf surfaceAxis = Axis.ZNegative Then
            If normal.Zn <= 0 AndAlso System.Math.Abs(normal.Zn) <= angle Then
                Return True
            End If
        End If
        Return False
    End Function


#End Region



End Class
End Namespace
