Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers

    ''' <summary>
    ''' Helper class for Actor objects.
    ''' </summary>
    Partial Public NotInheritable Class ActorHelper
#Region "Private fields"
        Private _actor As Actor3D
#End Region 'Private fields

#Region "2D Clipper booleans"

#Region "Allowed OperationType's for 2DClipper"
        ''' <summary>
        ''' Map to the clipper boolean operations to the ActorHelper operation type.
        ''' </summary>
        ''' <param name="operationTypeActorHelper">Boolean operation</param>
        Private Shared Function ClipTypeFromBooleanOperationType(ByVal operationTypeActorHelper As BooleanOperationType) As ClipType
            Dim operationTypeClipper As ClipType

            Select Case operationTypeActorHelper

                Case BooleanOperationType.Difference
                    operationTypeClipper = ClipType.ctDifference

                Case BooleanOperationType.Intersection
                    operationTypeClipper = ClipType.ctIntersection

                Case BooleanOperationType.InverseDifference
                    ' InverseDifference maps to Xor: the areas covered by exactly one of the two
                    ' sides.
                    operationTypeClipper = ClipType.ctXor

                Case BooleanOperationType.Union
                    operationTypeClipper = ClipType.ctUnion

                ' Any unmapped operation type falls back to intersection instead of failing.
                Case Else
                    operationTypeClipper = ClipType.ctIntersection

            End Select

            Return operationTypeClipper
        End Function


#End Region 'Allowed OperationType's for 2DClipper

#Region "BooleanOperationType.Union"

        ''' <summary>
        ''' Union boolean operations between 2D profiles of a list of faces.
        ''' </summary>
        ''' <param name="faceObjects">List of faces.</param>
        ''' <param name="useOpenings">True to specify if the Openings have to be converted to polygons.</param>
        ''' <param name="changeEndResultOrientation">Set to <c>true</c> to specify if the orientation of the end result profiles is to be changed.</param>
        ''' <param name="operationType">Set the name of the BooleanOperations as defined in BooleanOperationType Enum Class.</param>
        ''' <param name="faces">The end result faces.</param>
        Public Shared Function TryBooleanOperation2DClipperOptimized(ByVal faceObjects As List(Of Face), useOpenings As Boolean, changeEndResultOrientation As Boolean, operationType As BooleanOperationType, ByRef faces As List(Of Face)) As Boolean

            Dim successOperation As Boolean = False

            Dim unionCount = 0
            Dim countAll = 0
            Dim countAllPlus = faceObjects.Count
            Dim singleUnionList = New List(Of Face)
            Dim resultListUnion As List(Of Face) = Nothing
            For Each currentFace In faceObjects

                singleUnionList.Add(currentFace)
                unionCount += 1
                countAll += 1

                ' Faces are unioned in batches. A batch is run once 50 new faces have been added
                ' since the last run, or when the last face is reached.
                If unionCount > 49 OrElse countAll = countAllPlus Then

                    ' The union replaces resultListUnion only on success. After a failed batch the
                    ' cleared list stays empty, so the carried-over faces are lost and the final
                    ' check fails unless a later batch succeeds.
                    If resultListUnion IsNot Nothing Then
                        resultListUnion.Clear()
                    End If
                    ' The batch's first face is passed both as firstItem and inside secondItems.
                    ' The union of the rest therefore already covers it, and unioning it again
                    ' changes nothing.
                    TryBooleanOperation2DClipper(singleUnionList(0), singleUnionList, True, True, BooleanOperationType.Union, BooleanOperationType.Union, resultListUnion)
                    ' The batch result seeds the next batch, so every run also includes all faces
                    ' merged so far.
                    singleUnionList = New List(Of Face)
                    If resultListUnion IsNot Nothing Then
                        For Each currentUnionFace In resultListUnion
                            singleUnionList.Add(currentUnionFace)
                        Next
                    End If
                    unionCount = 0

                End If
            Next


            ' An empty faceObjects never runs a batch, so this returns False and leaves faces
            ' unchanged.
            If resultListUnion IsNot Nothing AndAlso resultListUnion.Count > 0 Then
                faces = resultListUnion
                successOperation = True
            Else
                successOperation = False
            End If

            Return successOperation
        End Function

#End Region 'BooleanOperationType.Union

#Region "BooleanOperationType.Difference"

        ''' <summary>
        ''' DIFFERENCE operation between 2D profiles of two faces.
        ''' </summary>
        ''' <param name="firstItem">The first item of the operation boolean between 2d profiles.</param>
        ''' <param name="secondItems">The list of second items of the operation boolean between 2d profiles.</param>
        ''' <param name="useOpenings">Set to <c>true</c> to specify if the openings are to be included.</param>
        ''' <param name="changeEndResultOrientation">Set to <c>true</c> to specify if the orientation of the end result profiles is to be changed.</param>
        ''' <param name="operationTypeFirst">Set the name of the BooleanOperations as defined in BooleanOperationType Enum Class.</param>
        ''' <param name="operationTypeSecond">Set the name of the BooleanOperations as defined in BooleanOperationType Enum Class.</param>
        ''' <param name="faces">The end result faces.</param>
        Public Shared Function TryBooleanOperation2DClipper(ByVal firstItem As Face, secondItems As List(Of Face), useOpenings As Boolean, changeEndResultOrientation As Boolean, operationTypeFirst As BooleanOperationType, operationTypeSecond As BooleanOperationType, ByRef faces As List(Of Face)) As Boolean
            Dim successOperation As Boolean
            Dim resolutionNumberDecimals As Integer = 0
            ' Despite its name, this value is passed to Clipper's constructor as init options.
            ' Clipper reads 2 as StrictlySimple and 3 as StrictlySimple plus ReverseSolution, so
            ' changeEndResultOrientation reverses the orientation of the output paths.
            If changeEndResultOrientation Then
                resolutionNumberDecimals = 3
            Else
                resolutionNumberDecimals = 2
            End If

            Dim unionPolygons As New Clipper(resolutionNumberDecimals)
            Dim differencePolygons As New Clipper(resolutionNumberDecimals)
            Dim unionSolution As New PolyTree
            Dim differenceSolution As New PolyTree
            Dim unionPolygonsList As New List(Of List(Of IntPoint))
            Dim secondItemsPolygonsList As New List(Of List(Of IntPoint))
            Dim secondItemsPolygonsListInverse As New List(Of List(Of IntPoint))
            Dim firstItemPolygonsList As New List(Of List(Of IntPoint))
            Dim secondItemsPolygons As New List(Of List(Of IntPoint))
            Dim bInverseUnionIsNecessary As Boolean = False


            If firstItem Is Nothing Then
                Return False
            End If

            If secondItems Is Nothing Then
                Return False
            End If

            If secondItems.Count = 0 Then
                ' Nothing to combine with: the first item is added to the list of faces, which is created if needed
                If faces Is Nothing Then
                    faces = New List(Of Face)
                End If
                faces.Add(firstItem)
                Return True
            End If

            ' With several second items, the first one is the subject and all others are clip
            ' paths, so a single Execute combines them all with operationTypeSecond.
            If secondItems.Count > 1 Then
                Dim bisFirst As Boolean = True
                For Each currentItem In secondItems
                    If bisFirst Then
                        ConvertFaceToClipperPolygons(currentItem, useOpenings, secondItemsPolygonsList)
                        bisFirst = False
                    Else
                        ConvertFaceToClipperPolygons(currentItem, useOpenings, secondItemsPolygonsListInverse)
                    End If
                Next
                unionPolygons.AddPaths(secondItemsPolygonsList, PolyType.ptSubject, True)
                ' Controls if the list of paths is empty
                If secondItemsPolygonsListInverse.Count > 0 Then
                    unionPolygons.AddPaths(secondItemsPolygonsListInverse, PolyType.ptClip, True)

                End If


                ' With openings, the result goes to a PolyTree to keep the nesting of outer
                ' outlines and holes. Without openings, flat paths are enough.
                If useOpenings Then

                    ' With pftNegative on both sides, only regions whose winding count is below
                    ' zero are filled. Paths wound the other way add no area to the result.
                    If unionPolygons.Execute(ClipTypeFromBooleanOperationType(operationTypeSecond), unionSolution, PolyFillType.pftNegative, PolyFillType.pftNegative) AndAlso unionSolution.Childs.Count > 0 Then
                        bInverseUnionIsNecessary = True
                    End If
                Else
                    If unionPolygons.Execute(ClipTypeFromBooleanOperationType(operationTypeSecond), unionPolygonsList, PolyFillType.pftNegative, PolyFillType.pftNegative) AndAlso unionPolygonsList.Count > 0 Then
                        bInverseUnionIsNecessary = True
                    End If
                End If
            Else


                ' A single second item needs no pre-combination, so its paths are used directly as
                ' the clip side.
                bInverseUnionIsNecessary = True
                ConvertFaceToClipperPolygons(System.Linq.Enumerable.First(secondItems), useOpenings, secondItemsPolygons)

            End If

            If bInverseUnionIsNecessary Then

                ConvertFaceToClipperPolygons(firstItem, useOpenings, firstItemPolygonsList)


                differencePolygons.AddPaths(firstItemPolygonsList, PolyType.ptSubject, True)

                ' Controls if the list of paths is empty
                If secondItemsPolygons.Count > 0 Then
                    differencePolygons.AddPaths(secondItemsPolygons, PolyType.ptClip, True)
                Else
                    ' This branch is reached when secondItemsPolygons is empty, normally after the
                    ' multi-item union. If a single second item gave no paths, the empty union
                    ' result is used and the clip side stays empty.
                    If useOpenings Then
                        differencePolygons.AddPaths(Clipper.PolyTreeToPaths(unionSolution), PolyType.ptClip, True)

                    Else
                        For Each currentPolygonSecondItems In unionPolygonsList
                            secondItemsPolygons.Add(currentPolygonSecondItems)
                        Next
                        differencePolygons.AddPaths(secondItemsPolygons, PolyType.ptClip, True)
                    End If


                End If
                If differencePolygons.Execute(ClipTypeFromBooleanOperationType(operationTypeFirst), differenceSolution, PolyFillType.pftNegative, PolyFillType.pftNegative) Then

                    If differenceSolution.Total > 0 Then
                        ' On success, faces is replaced by a new list. In contrast, the
                        ' empty-secondItems case appends firstItem to the list the caller passed
                        ' in.
                        faces = ConvertPolyTreeToFaces(differenceSolution)
                        successOperation = True
                    Else
                        successOperation = False
                    End If
                Else
                    successOperation = False
                End If
            Else
                ' When the multi-item union yields nothing, firstItem is not processed, and faces
                ' keeps its previous value.
                successOperation = False
            End If
            Return successOperation
        End Function

#End Region 'BooleanOperationType.Difference

#Region "Polygon Operations"

#Region "BooleanOperationType.SimplifyPolygon"

        ''' <summary>
        ''' Simplify 2D profile of a face.
        ''' </summary>
        ''' <param name="face">The face that its 2D profile need to be simplifed.</param>
        ''' <param name="useOpenings">Set to <c>true</c> to specify if the openings are to be included.</param>
        ''' <param name="fillType">The fill type used to simplify the polygon.</param>
        ''' <param name="faces">The end result faces.</param>
        Public Shared Function TrySimplifyPolygon2DClipper(ByVal face As Face, useOpenings As Boolean, ByVal fillType As PolyFillType, ByRef faces As List(Of Face)) As Boolean
            Dim successOperation As Boolean
            Dim polygonOriginalFace As New List(Of List(Of IntPoint))
            Dim polygonNewFaces As New List(Of List(Of IntPoint))


            ConvertFaceToClipperPolygons(face, useOpenings, polygonOriginalFace)

            ' Only the first path of the converted face is simplified, and any further paths are
            ' dropped. A face that converts to no paths makes First throw
            ' InvalidOperationException.
            polygonNewFaces = Clipper.SimplifyPolygon(System.Linq.Enumerable.First(polygonOriginalFace), fillType)

            faces = ConvertClipperPolygonsToFaces(polygonNewFaces, False)
            If faces.Count > 0 Then
                successOperation = True
            Else
                successOperation = False
            End If
            Return successOperation
        End Function

#End Region 'BooleanOperationType.SimplifyPolygon

#Region "BooleanOperationType.InverseUnion"

        ''' <summary>
        ''' InverseUnion Boolean Operation use OFFSETTING method to obtain the same result.
        ''' </summary>
        ''' <param name="firstItem">The item of the operation between 2d profiles.</param>
        ''' <param name="useOpenings">Set to <c>true</c> to specify if the openings are to be included.</param>
        ''' <param name="delta">Specify the distance of the morphing for the Offsetting method.</param>
        ''' <param name="faces">The end result faces.</param>
        Public Shared Function TryOffsetting2DClipper(ByVal firstItem As Face, useOpenings As Boolean, delta As Double, ByRef faces As List(Of Face)) As Boolean
            Dim successOperation As Boolean
            Dim polygonsSolution As PolyTree

            ' With openings requested, no offset is done, and faces is left unchanged.
            If Not useOpenings Then
                Dim polygonOriginalFace As New List(Of List(Of IntPoint))
                ' Miter limit 2: a corner whose miter would reach past 2 × delta is squared off.
                ' The 0.25 arc tolerance only affects round joins, so it has no effect with
                ' jtMiter.
                Dim cof As ClipperOffset = New ClipperOffset(2.0, 0.25)
                polygonsSolution = New PolyTree
                Dim scaleFactor As Integer = 10000000
                ConvertFaceToClipperPolygons(firstItem, useOpenings, polygonOriginalFace)
                cof.AddPaths(polygonOriginalFace, JoinType.jtMiter, EndType.etClosedPolygon)
                ' Delta must be in the same integer units as the IntPoint outline. With the factor
                ' 10,000,000, a delta of 0.05 becomes 500,000. A positive delta grows the outline
                ' and a negative one shrinks it.
                cof.Execute(polygonsSolution, delta * scaleFactor)
                faces = ConvertPolyTreeToFaces(polygonsSolution)
                ' The result is True even when the offset produced no polygons, for example when a
                ' negative delta shrinks the outline away.
                successOperation = True
            Else
                successOperation = False
            End If
            Return successOperation
        End Function

#End Region 'BooleanOperationType.InverseUnion

#End Region 'Polygon Operations

#End Region '2D Clipper booleans



        Public Function TryGetVolumeAndArea(geometryName As String, useFaces As Boolean, ByRef volume As Double, ByRef area As Double) As Boolean
            Dim success As Boolean = False
            Dim handleModel As Int64
            Dim value As Int64

            handleModel = GeometryKernel.OpenModel(IntPtr.Zero)
            SetFormatForOwlModelWithConceptualFaces(handleModel, True)

            ' On failure, the model is closed, and volume and area keep the caller's values.
            If Not TryCreateBoundaryRepresentationInstance(handleModel, _actor, CType(Nothing, Double()), True, value) Then
                ' Closing the model
                GeometryKernel.CloseModel(handleModel)
                success = False
                Return success
            End If

            ' Both measures are taken from value while handleModel is still open. The buffers are
            ' cleared and the model closed only afterwards.
            volume = GeometryKernel.GetVolume(value, IntPtr.Zero, IntPtr.Zero)

            area = GeometryKernel.GetArea(value, IntPtr.Zero, IntPtr.Zero)

            ' Operation successful: all handles to internal buffers are cleared and the model is closed
            GeometryKernel.ClearedExternalBuffers(handleModel)
            GeometryKernel.CloseModel(handleModel)

            success = True
            Return success
        End Function

        ''' <summary>
        ''' Compute the area of a convex polygon.
        ''' </summary>
        ''' <param name="points">The vertices of a convex polygon.</param>
        ''' <param name="pointsHaveZ">Does the convex polygon have Z coordinate?</param>
        ''' <param name="hasNormals">Are the given points specifying normals as well?</param>
        ''' <returns>The area of the polygon or -1.0 in case on error.</returns>
        Public Shared Function GetConvexPolygonArea(ByVal points As Double(), ByVal pointsHaveZ As Boolean, ByVal hasNormals As Boolean) As Double
            Dim area As Double
            Dim nextIndex As Integer = 0
            Dim stepSize As Integer = 0

            area = -1.0

            ' The array is flat. Each vertex takes 2 entries (x, y), 3 entries (x, y, z) or 6
            ' entries (x, y, z plus a normal). The length must be a whole number of vertices, or
            ' the read of y runs past the end.
            If pointsHaveZ Then
                If hasNormals Then
                    nextIndex = 6
                    stepSize = 6
                Else
                    nextIndex = 3
                    stepSize = 3
                End If
            Else
                ' Normals are only accepted together with Z, so a 2D layout with normals returns
                ' -1.0.
                If hasNormals Then
                    Return area
                End If
                nextIndex = 2
                stepSize = 2
            End If

            Dim sum As Double = 0
            Dim prevx As Double
            Dim prevy As Double
            Dim nextx As Double
            Dim nexty As Double

            ' An array with fewer than two entries throws here. A single vertex gives area 0.
            prevx = points(0)
            prevy = points(1)

            While nextIndex < points.Length
                nextx = points(nextIndex)
                nexty = points(nextIndex + 1)
                nextIndex += stepSize
                ' This is the trapezoid (shoelace) form, using x and y only, so Z is ignored and
                ' the area is that of the projection on the XY plane. Convexity is not needed.
                ' Example for the unit square (0,0),(1,0),(1,1),(0,1): the terms are 0, 0, −2 and
                ' closing 0, so the sum is −2 and the area is |−2/2| = 1.
                sum += (nextx - prevx) * (nexty + prevy)
                prevx = nextx
                prevy = nexty
            End While

            ' Close the polygon if the last point is not the first one
            If points(0) <> prevx OrElse points(1) <> prevy Then
                ' If the first point is repeated at the end, this term would be zero anyway, so
                ' open and closed lists give the same area.
                sum += (points(0) - prevx) * (points(1) + prevy)
            End If

            ' The sign of the sum depends on orientation: counter-clockwise gives a negative sum.
            ' Abs makes the result independent of vertex order direction.
            area = System.Math.Abs(sum / 2)

            Return area
        End Function ' GetConvexPolygonArea


        ''' <summary>
        ''' Compute the area of a convex polygon.
        ''' </summary>
        ''' <param name="points">The vertices of a convex polygon.</param>
        ''' <param name="pointsHaveZ">Does the convex polygon have Z coordinate?</param>
        ''' <returns>The area of the polygon or -1.0 in case on error.</returns>
        Public Shared Function GetConvexPolygonArea(ByVal points As Double(), ByVal pointsHaveZ As Boolean) As Double
            Return GetConvexPolygonArea(points, pointsHaveZ, False)
        End Function ' GetConvexPolygonArea

        ''' <summary>
        ''' Compute the perimeter of a convex polygon.
        ''' </summary>
        ''' <param name="points">The vertices of a convex polygon.</param>
        ''' <param name="pointsHaveZ">Does the convex polygon have Z coordinate?</param>
        ''' <param name="hasNormals">Are the given points specifying normals as well?</param>
        ''' <returns>The perimeter of the polygon or -1.0 in case on error.</returns>
        Public Shared Function GetPolygonPerimeter(ByVal points As Double(), ByVal pointsHaveZ As Boolean, ByVal hasNormals As Boolean) As Double
            Dim perimeter As Double
            Dim nextIndex As Integer = 0
            Dim stepSize As Integer = 0

            ' The same vertex layouts as the area are used: 2, 3 or 6 entries per vertex, and the
            ' length must be a whole number of vertices.
            If pointsHaveZ Then
                If hasNormals Then
                    nextIndex = 6
                    stepSize = 6
                Else
                    nextIndex = 3
                    stepSize = 3
                End If
            Else
                If hasNormals Then
                    perimeter = -1.0
                    Return perimeter
                End If
                nextIndex = 2
                stepSize = 2
            End If

            perimeter = 0.0

            Dim prevx As Double
            Dim prevy As Double
            Dim nextx As Double
            Dim nexty As Double

            prevx = points(0)
            prevy = points(1)
            ' Z is set to 0, so each segment length is measured in the XY plane only. The unit
            ' square gives 1 + 1 + 1 + 1 = 4.
            Dim segmentStartPoint As New Math.[Double].Vector3(prevx, prevy, 0)
            Dim segmentEndPoint As Math.[Double].Vector3

            While nextIndex < points.Length
                nextx = points(nextIndex)
                nexty = points(nextIndex + 1)
                segmentEndPoint = New Math.[Double].Vector3(nextx, nexty, 0)
                nextIndex += stepSize
                perimeter += System.Math.Abs((segmentEndPoint - segmentStartPoint).GetLength())
                prevx = nextx
                prevy = nexty
                segmentStartPoint = New Math.[Double].Vector3(prevx, prevy, 0)
            End While

            ' Close the polygon if the last point is not the first one
            If points(0) <> prevx OrElse points(1) <> prevy Then
                ' A list that already repeats the first point gets no extra segment, so open and
                ' closed lists give the same perimeter.
                Dim firstPoint As New Math.[Double].Vector3(points(0), points(1), 0)
                perimeter += System.Math.Abs((firstPoint - segmentStartPoint).GetLength())
            End If

            Return perimeter
        End Function ' GetPolygonPerimeter

        ''' <summary>
        ''' Compute the perimeter of a convex polygon.
        ''' </summary>
        ''' <param name="points">The vertices of a convex polygon.</param>
        ''' <param name="pointsHaveZ">Does the convex polygon have Z coordinate?</param>
        ''' <returns>The perimeter of the polygon or -1.0 in case on error.</returns>
        Public Shared Function GetPolygonPerimeter(ByVal points As Double(), ByVal pointsHaveZ As Boolean) As Double
            Return GetPolygonPerimeter(points, pointsHaveZ, False)
        End Function
    End Class
End Namespace
