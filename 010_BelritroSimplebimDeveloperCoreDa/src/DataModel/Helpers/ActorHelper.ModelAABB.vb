' Computes axis-aligned bounding boxes that enclose groups of actors, and tests one actor's
' transformed box against a plane. The three shared GetModelAABB overloads differ only in where
' the actors come from: rows of a collection, keys looked up in a model view, or a set of actor
' objects. All three run the same fold, in which the first accepted box seeds six running bounds
' and each later box can only widen them. Two overloads take a previous box, so a result can be
' grown across calls. IsAABBIntersectingPlane is an instance method and works on the actor held in
' m_actor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper

#Region "Variables declaration"

        ''' <summary>
        ''' Actor whose box IsAABBIntersectingPlane transforms and tests; that method reads it, so
        ''' it has to be assigned before the method is called.
        ''' </summary>
        Private m_actor As ReferenceGeometry.Actor3D

#End Region

#Region "Methods"
#Region "Private"
#End Region

#Region "Public"
#Region "GetModelAABB"
        ''' <summary>
        ''' Folds the boxes of the actors attached to the given rows into one enclosing box. For
        ''' example, boxes (0,0,0)-(1,1,1) and (-2,0.5,0)-(0.5,3,1) give (-2,0,0)-(1,3,1). If no
        ''' actor contributes, the six bounds keep their Double default of 0 and the result is built
        ''' from zeros.
        ''' </summary>
        Public Shared Function GetModelAABB(rows As RowCollection) As AxisAlignedBoundingBox
            Dim xmax As Double
            Dim ymax As Double
            Dim zmax As Double
            Dim xmin As Double
            Dim ymin As Double
            Dim zmin As Double

            ' Stays True until the first accepted box, which replaces the bounds outright; without
            ' this, the zero defaults would leak in, and a box lying wholly at positive
            ' coordinates would be stretched to include 0.
            Dim init As Boolean = True
            For Each row In rows
                Dim actors3D As List(Of ReferenceGeometry.Actor3D) = Nothing
                Dim actors2D As List(Of ReferenceGeometry.Actor2D) = Nothing
                'check 3D
                If TryGetActors(row, row.Model, actors3D) Then
                    For Each actor3d In actors3D
                        Dim aabb As AxisAlignedBoundingBox = Nothing
                        ' 3D actors are filtered on HasGeometry before their box is computed,
                        ' whereas 2D actors below are filtered on whether the computed box has a
                        ' value.
                        If Not actor3d.HasGeometry Then
                            Continue For
                        End If
                        aabb = GetActorAABB(actor3d)

                        If init Then
                            init = False
                            xmax = aabb.XMax
                            ymax = aabb.YMax
                            zmax = aabb.ZMax
                            xmin = aabb.XMin
                            ymin = aabb.YMin
                            zmin = aabb.ZMin
                        Else
                            ' Each axis is widened on its own: the max bounds grow to larger
                            ' values and the min bounds shrink to smaller ones.
                            If xmax < aabb.XMax Then
                                xmax = aabb.XMax
                            End If
                            If ymax < aabb.YMax Then
                                ymax = aabb.YMax
                            End If
                            If zmax < aabb.ZMax Then
                                zmax = aabb.ZMax
                            End If
                            If xmin > aabb.XMin Then
                                xmin = aabb.XMin
                            End If
                            If ymin > aabb.YMin Then
                                ymin = aabb.YMin
                            End If
                            If zmin > aabb.ZMin Then
                                zmin = aabb.ZMin
                            End If
                        End If
                    Next
                ElseIf TryGetActors(row, row.Model, actors2D) Then
                    For Each actor2d In actors2D
                        Dim aabb As AxisAlignedBoundingBox = GetActorAABB(actor2d)
                        If Not aabb.HasValue Then
                            Continue For
                        End If

                        If init Then
                            init = False
                            xmax = aabb.XMax
                            ymax = aabb.YMax
                            zmax = aabb.ZMax
                            xmin = aabb.XMin
                            ymin = aabb.YMin
                            zmin = aabb.ZMin
                        Else
                            If xmax < aabb.XMax Then
                                xmax = aabb.XMax
                            End If
                            If ymax < aabb.YMax Then
                                ymax = aabb.YMax
                            End If
                            If zmax < aabb.ZMax Then
                                zmax = aabb.ZMax
                            End If
                            If xmin > aabb.XMin Then
                                xmin = aabb.XMin
                            End If
                            If ymin > aabb.YMin Then
                                ymin = aabb.YMin
                            End If
                            If zmin > aabb.ZMin Then
                                zmin = aabb.ZMin
                            End If
                        End If
                    Next
                End If
            Next

            ' The constructor takes the min corner first, then the max corner.
            Return New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)
        End Function
        ''' <summary>
        ''' Runs the same fold, but the actors are given as keys resolved against the model view:
        ''' the 3D collection is tried first, then the 2D one, and keys found in neither are
        ''' skipped. A previous box with a value seeds the bounds, so the result always contains it.
        ''' For example, previous (0,0,0)-(1,1,1) plus an actor (2,0,0)-(3,1,1) yields
        ''' (0,0,0)-(3,1,1).
        ''' </summary>
        Public Shared Function GetModelAABB(modelView As ModelView, actors As ActorKeyValueCollection, previousAABB As AxisAlignedBoundingBox) As AxisAlignedBoundingBox
            Dim xmax As Double
            Dim ymax As Double
            Dim zmax As Double
            Dim xmin As Double
            Dim ymin As Double
            Dim zmin As Double
            Dim initial As Boolean

            initial = True
            ' Clearing initial here makes the previous box a starting point, instead of letting
            ' the first actor's box replace it.
            If previousAABB.HasValue Then
                initial = False
                xmin = previousAABB.XMin
                ymin = previousAABB.YMin
                zmin = previousAABB.ZMin
                xmax = previousAABB.XMax
                ymax = previousAABB.YMax
                zmax = previousAABB.ZMax
            End If

            ' Both actor collections are read once, before the loop, rather than once per key.
            Dim actor3ds As Actor3DCollection = modelView.Actors3D
            Dim actors2Ds As Actor2DCollection = modelView.Actors2D
            For Each keyValue In actors
                Dim actor3d As Actor3D = Nothing
                Dim actor2d As Actor2D = Nothing
                Dim actorAABB As AxisAlignedBoundingBox = Nothing
                'graphic model mode
                If actor3ds.TryGetActor(keyValue, actor3d) Then
                    actorAABB = GetActorAABB(actor3d)
                    'graphic model mode with 2d view (axonometric, ...)
                ElseIf actors2Ds.TryGetActor(keyValue, actor2d) Then
                    actorAABB = GetActorAABB(actor2d)
                Else
                    Continue For
                End If

                ' Actors whose box has no value are ignored rather than being folded in.
                If actorAABB.HasValue Then
                    If initial Then
                        initial = False
                        xmax = actorAABB.XMax
                        ymax = actorAABB.YMax
                        zmax = actorAABB.ZMax
                        xmin = actorAABB.XMin
                        ymin = actorAABB.YMin
                        zmin = actorAABB.ZMin
                    Else
                        If xmax < actorAABB.XMax Then
                            xmax = actorAABB.XMax
                        End If
                        If ymax < actorAABB.YMax Then
                            ymax = actorAABB.YMax
                        End If
                        If zmax < actorAABB.ZMax Then
                            zmax = actorAABB.ZMax
                        End If
                        If xmin > actorAABB.XMin Then
                            xmin = actorAABB.XMin
                        End If
                        If ymin > actorAABB.YMin Then
                            ymin = actorAABB.YMin
                        End If
                        If zmin > actorAABB.ZMin Then
                            zmin = actorAABB.ZMin
                        End If
                    End If
                End If
            Next

            ' With no previous box and no actor box that has a value, this returns a box of zeros,
            ' as the row-based overload does.
            Return New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)
        End Function
        ''' <summary>
        ''' Runs the same incremental fold over actor objects, reading each actor's AABBTransformed
        ''' directly instead of looking actors up by key and going through GetActorAABB.
        ''' </summary>
        Public Shared Function GetModelAABB(modelView As DataModelView.ModelView, actors As HashSet(Of ReferenceGeometry.ActorBase), previousAABB As ReferenceGeometry.AxisAlignedBoundingBox) As ReferenceGeometry.AxisAlignedBoundingBox
            Dim xmax As Double
            Dim ymax As Double
            Dim zmax As Double
            Dim xmin As Double
            Dim ymin As Double
            Dim zmin As Double

            ' Despite its name, True here means no bounds are set yet; the first box with a value
            ' then seeds them.
            Dim aabbInitialized As Boolean = True
            If previousAABB.HasValue Then
                aabbInitialized = False
                xmin = previousAABB.XMin
                ymin = previousAABB.YMin
                zmin = previousAABB.ZMin

                xmax = previousAABB.XMax
                ymax = previousAABB.YMax
                zmax = previousAABB.ZMax
            End If

            ' HashSet order is unspecified, but min/max folding gives the same result in any
            ' order.
            For Each actor As ActorBase In actors
                Dim actorAABB As ReferenceGeometry.AxisAlignedBoundingBox = actor.AABBTransformed
                If actorAABB.HasValue Then
                    If aabbInitialized Then
                        aabbInitialized = False
                        xmax = actorAABB.XMax
                        ymax = actorAABB.YMax
                        zmax = actorAABB.ZMax
                        xmin = actorAABB.XMin
                        ymin = actorAABB.YMin
                        zmin = actorAABB.ZMin
                    Else
                        If xmax < actorAABB.XMax Then
                            xmax = actorAABB.XMax
                        End If
                        If ymax < actorAABB.YMax Then
                            ymax = actorAABB.YMax
                        End If
                        If zmax < actorAABB.ZMax Then
                            zmax = actorAABB.ZMax
                        End If
                        If xmin > actorAABB.XMin Then
                            xmin = actorAABB.XMin
                        End If
                        If ymin > actorAABB.YMin Then
                            ymin = actorAABB.YMin
                        End If
                        If zmin > actorAABB.ZMin Then
                            zmin = actorAABB.ZMin
                        End If
                    End If
                End If
            Next

            ' The min corner comes first, matching the other overloads.
            Return New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)
        End Function
#End Region

        ''' <summary>
        ''' Transforms m_actor's box by transformationMatrix, then checks its eight corners one at a
        ''' time with IsPointIntersectingPlane, passing plane and d through unchanged. It returns
        ''' True at the first corner that passes and False only if all eight fail; no edge or face
        ''' of the box is tested on its own.
        ''' </summary>
        Public Function IsAABBIntersectingPlane(plane As Vector3, d As Double, transformationMatrix As Matrix4) As Boolean
            'get 8 points from box and check if the plane is intersecting them

            Dim aabb As AxisAlignedBoundingBox = GetTransformedAABB(transformationMatrix, m_actor.AABB)
            ' p1 through p8 cover every min/max combination of x, y and z, with p1 the all-min
            ' corner and p8 the all-max corner.
            Dim p1 As New Vector3(aabb.XMin, aabb.YMin, aabb.ZMin)
            Dim p2 As New Vector3(aabb.XMin, aabb.YMax, aabb.ZMin)
            Dim p3 As New Vector3(aabb.XMin, aabb.YMin, aabb.ZMax)
            Dim p4 As New Vector3(aabb.XMin, aabb.YMax, aabb.ZMax)
            Dim p5 As New Vector3(aabb.XMax, aabb.YMin, aabb.ZMin)
            Dim p6 As New Vector3(aabb.XMax, aabb.YMax, aabb.ZMin)
            Dim p7 As New Vector3(aabb.XMax, aabb.YMin, aabb.ZMax)
            Dim p8 As New Vector3(aabb.XMax, aabb.YMax, aabb.ZMax)
            If IsPointIntersectingPlane(plane, d, p1) Then
                Return True
            End If
            If IsPointIntersectingPlane(plane, d, p2) Then
                Return True
            End If
            If IsPointIntersectingPlane(plane, d, p3) Then
                Return True
            End If
            If IsPointIntersectingPlane(plane, d, p4) Then
                Return True
            End If
            If IsPointIntersectingPlane(plane, d, p5) Then
                Return True
            End If
            If IsPointIntersectingPlane(plane, d, p6) Then
                Return True
            End If
            If IsPointIntersectingPlane(plane, d, p7) Then
                Return True
            End If
            If IsPointIntersectingPlane(plane, d, p8) Then
                Return True
            End If
            ' Reached only when none of the eight corners passed the test.
            Return False
        End Function

#End Region
#End Region

    End Class
End Namespace
