' Selects an actor's surfaces whose face normals point along a chosen axis within an angular
' limit. GetZPositiveSurfaces turns an angle in degrees into a cosine limit and passes it, with
' the Z positive axis, to GetSurfacesInDirection. That method walks the actor's surfaces and tests
' each normal with one of the sign-and-cosine checks below. The equal flag picks the inclusive
' check IsZPositive or the strict check IsZNegative, and despite their names both accept any axis.
' The angle wrappers take radians and call the same checks.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ' SURFACE
#Region "Vertical Z"

    'For local geometry of a cuboid, compare the local normal of each face 
    Public Function GetZPositiveSurfaces(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As List(Of Surface)

        ' Without geometry the caller gets Nothing rather than an empty list, so callers must
        ' check for Nothing before iterating.
        If Not mActor.HasGeometry Then Return Nothing
        Dim _Surfaces As New List(Of Surface)
        ' The angle is measured from the axis, and a normal's Z component is compared against this
        ' cosine. For example, 30 degrees gives about 0.866, so a normal with Zn 0.9 passes and
        ' one with Zn 0.5 does not. A zero angle gives 1, which no component can exceed when equal
        ' is False.
        Dim deltaCos As Double = System.Math.Cos(Matrix4.Deg2rad(angle))
        Return GetSurfacesInDirection(Axis.ZPositive, deltaCos, equal, transformed, geometryName)
    End Function


#End Region

    ' SURFACE
#Region "Horizontal Surface"



    Private Function GetSurfacesInDirection(ByVal localdirection As Axis, ByVal deltaCos As Double, ByVal equal As Boolean, ByVal transformed As Boolean, ByVal geometryname As String) As List(Of Surface)
        Dim _Surfaces As New List(Of Surface)
        ' Surfaces are fetched from the actor using the transformed flag and geometry name exactly
        ' as this method received them.
        Dim _processSurfaces As List(Of Surface) = mActor.GetSurfaces(transformed, True, geometryname)
        For Each surface As Surface In _processSurfaces
            ' GetNormals maps each distinct normal to a collection whose Count is tested below. An
            ' empty map leaves the surface out.
            Dim normals = surface.GetNormals()
            Dim addSurface As Boolean = False
            If normals.Count > 0 Then
                For Each normal In normals.Keys
                    ' On a surface of more than one triangle, a normal whose collection has two or
                    ' fewer entries is skipped. Only a normal backed by at least three entries can
                    ' qualify such a surface, while a single-triangle surface is tested on every
                    ' normal.
                    If surface.Triangles.Count > 1 AndAlso normals(normal).Count <= 2 Then Continue For
                    ' One qualifying normal is enough: both branches stop scanning as soon as a
                    ' normal passes, so each surface is added at most once.
                    If equal Then

                        ' Inclusive test: a normal exactly on the cosine limit is accepted, and so
                        ' is a zero component when the limit is zero or below.
                        If Not IsZPositive(localdirection, deltaCos, normal) Then Continue For

                        addSurface = True
                        Exit For

                    Else
                        ' Strict test: a normal exactly on the cosine limit is rejected.
                        If IsZNegative(localdirection, deltaCos, normal) Then
                            addSurface = True
                            Exit For
                        End If
                        If addSurface Then Exit For
                    End If
                Next
            End If
            If addSurface Then
                _Surfaces.Add(surface)
            End If
        Next
        ' Surfaces keep the order in which GetSurfaces returned them, and the list is empty, not
        ' Nothing, when none qualify.
        Return _Surfaces
    End Function

#End Region

#Region "Analysis"

    ''' <summary>
    ''' Unlike GetZPositiveSurfaces, no Matrix4.Deg2rad call is made here: angle goes straight to
    ''' Math.Cos and is therefore read as radians, so Math.PI / 6 gives about 0.866. NoInlining
    ''' keeps the JIT from folding these small checks into their callers.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function IsZNegativeAngle(ByVal localdirection As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        Dim deltaCos As Double = System.Math.Cos(angle)
        Return IsZNegative(localdirection, deltaCos, normal)
    End Function

    ''' <summary>
    ''' Same as IsZNegativeAngle, but uses the inclusive limit of IsZPositive.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function IsZPositiveAngle(ByVal localdirection As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        Dim deltaCos As Double = System.Math.Cos(angle)
        Return IsZPositive(localdirection, deltaCos, normal)
    End Function

    ''' <summary>
    ''' Radian wrapper for IsLocalZNegative, which selects normals on the axis side but outside the
    ''' cosine limit.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function IsLocalZNegativeAngle(ByVal localdirection As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        Dim deltaCos As Double = System.Math.Cos(angle)
        Return IsLocalZNegative(localdirection, deltaCos, normal)
    End Function


    ''' <summary>
    ''' Check if the normal points to the local direction, the limit itself excluded
    ''' </summary>
    ''' <param name="normal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function IsZNegative(ByVal localdirection As Axis, ByVal deltaCos As Double, ByVal normal As VertexNormal3D) As Boolean
        ' For the given axis, only the matching component of the normal is read. It must have the
        ' axis sign and a magnitude strictly above deltaCos. With deltaCos 0.866 and
        ' Axis.ZNegative, Zn -0.95 passes, while -0.866 and 0.95 fail. Any Axis value not listed
        ' falls to Case Else and returns False.
        Select Case localdirection
            Case Axis.XPositive
                Select Case True
                    Case normal.Xn > 0 AndAlso System.Math.Abs(normal.Xn) > deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.XNegative
                Select Case True
                    Case normal.Xn < 0 AndAlso System.Math.Abs(normal.Xn) > deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.YPositive
                Select Case True
                    Case normal.Yn > 0 AndAlso System.Math.Abs(normal.Yn) > deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.YNegative
                Select Case True
                    Case normal.Yn < 0 AndAlso System.Math.Abs(normal.Yn) > deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.ZPositive
                Select Case True
                    Case normal.Zn > 0 AndAlso System.Math.Abs(normal.Zn) > deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.ZNegative
                Select Case True
                    Case normal.Zn < 0 AndAlso System.Math.Abs(normal.Zn) > deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Check if the normal points to the local direction, the limit itself included
    ''' </summary>
    ''' <param name="normal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function IsZPositive(ByVal localdirection As Axis, ByVal deltaCos As Double, ByVal normal As VertexNormal3D) As Boolean
        ' Mirror of IsZNegative with both tests inclusive, so a zero component counts as either
        ' sign. When deltaCos is zero or negative, the magnitude test always holds and only the
        ' sign decides. A component of 0 then passes for both the positive and the negative axis.
        Select Case localdirection
            Case Axis.XPositive
                Select Case True
                    Case normal.Xn >= 0 AndAlso System.Math.Abs(normal.Xn) >= deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.XNegative
                Select Case True
                    Case normal.Xn <= 0 AndAlso System.Math.Abs(normal.Xn) >= deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.YPositive
                Select Case True
                    Case normal.Yn >= 0 AndAlso System.Math.Abs(normal.Yn) >= deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.YNegative
                Select Case True
                    Case normal.Yn <= 0 AndAlso System.Math.Abs(normal.Yn) >= deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.ZPositive
                Select Case True
                    Case normal.Zn >= 0 AndAlso System.Math.Abs(normal.Zn) >= deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.ZNegative
                Select Case True
                    Case normal.Zn <= 0 AndAlso System.Math.Abs(normal.Zn) >= deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Check if the normal lies on the side of the local direction but outside the limit
    ''' </summary>
    ''' <param name="normal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function IsLocalZNegative(ByVal localdirection As Axis, ByVal deltaCos As Double, ByVal normal As VertexNormal3D) As Boolean
        ' Accepts normals on the axis side, zero included, whose component magnitude is strictly
        ' below deltaCos, which is exactly the band IsZPositive rejects in that half-space. For a
        ' component of zero or of the axis sign, exactly one of the two returns True. Example with
        ' deltaCos 0.866 and Axis.ZPositive: Zn 0.5 passes, 0.9 fails on magnitude, and -0.1 fails
        ' on sign.
        Select Case localdirection
            Case Axis.XPositive
                Select Case True
                    Case normal.Xn >= 0 AndAlso System.Math.Abs(normal.Xn) < deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.XNegative
                Select Case True
                    Case normal.Xn <= 0 AndAlso System.Math.Abs(normal.Xn) < deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.YPositive
                Select Case True
                    Case normal.Yn >= 0 AndAlso System.Math.Abs(normal.Yn) < deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.YNegative
                Select Case True
                    Case normal.Yn <= 0 AndAlso System.Math.Abs(normal.Yn) < deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.ZPositive
                Select Case True
                    Case normal.Zn >= 0 AndAlso System.Math.Abs(normal.Zn) < deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Axis.ZNegative
                Select Case True
                    Case normal.Zn <= 0 AndAlso System.Math.Abs(normal.Zn) < deltaCos
                        Return True
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select
    End Function


#End Region


End Class
End Namespace
