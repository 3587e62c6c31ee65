' Converts planar faces to and from the integer polygon types of the Clipper library so that 2D
' boolean operations can run on model geometry. Face coordinates are scaled by 10,000,000 into
' IntPoint paths, and Clipper results are scaled back by 0.0000001 and rounded to 7 decimals, with
' Z set to 0. Results arrive either as a flat list of paths or as a PolyNode tree whose nesting
' gives outer contours and holes. Requested boolean operations are mapped onto Clipper's clip
' types, and faces for an instance are read from the geometry engine.
Imports System.Runtime.InteropServices
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Application.Common
Imports Belritro.simplebim.Developer.Core.Application.IFC2X3_FINAL
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.DataCube.Descriptions
Imports Belritro.simplebim.Developer.Core.Application.Instances


Imports Belritro.simplebim.Developer.Core.DataCube.Descriptions.SimpleTypes
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Configuration
Imports Belritro.simplebim.Developer.Core.DataCube.Connections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Serialization
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Serialization.Configuration
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.Serialization.Technology
Imports Belritro.simplebim.Developer.Core.Math.LinAl

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper
#Region "BooleanOperation"


        ''' <summary>
        ''' Returns True only when TryGetFaces succeeds and CreateFacesFromGeometryArrays yields at
        ''' least one face; faces is assigned only in that case, so on False the caller's list is
        ''' left as it was.
        ''' </summary>
        Public Shared Function TryGetFacesForInstance(ByVal instance As Long, ByVal owlModel As Long, ByVal hasNormals As Boolean, ByVal includeNormalsToFaces As Boolean, ByRef faces As List(Of Face)) As Boolean

            Dim coordinates As Integer = 0
            Dim indices As Integer = 0
            Dim totalPointCount As Integer = 0
            Dim resultFaces As List(Of Face)
            ' The point count filled in here is the only value passed on to the face-building step
            ' below.
            If Not TryGetFaces(instance, owlModel, True, coordinates, indices, totalPointCount) Then
                Return False
            End If
            resultFaces = Nothing
            resultFaces = CreateFacesFromGeometryArrays(totalPointCount, hasNormals, includeNormalsToFaces)
            If resultFaces IsNot Nothing Then
                If resultFaces.Count > 0 Then
                    faces = resultFaces
                Else
                    Return False
                End If
            Else
                Return False
            End If
            Return True
        End Function


#Region "Machine Learning Case Specific NOT OPTIMUM"
        ''' <summary>
        ''' Projects a face onto XY by reading the first two values of each vertex, so Z is dropped.
        ''' Scaling by 10,000,000 keeps 7 decimal places in Clipper's integer coordinates; for
        ''' example 1.5 becomes 15,000,000.
        ''' </summary>
        Private Shared Function ConvertToClipperPath(ByVal sourceFace As Object, ByVal includeAllBoundaries As Boolean) As List(Of IntPoint)
            Dim intPointList As New List(Of IntPoint)
            Dim clipperScale As Integer = 10000000
            Dim pointIndex As Integer = 0
            Dim pointSlide As Integer = 0
            ' Vertices with normals take six values each, presumably position then normal, so the
            ' stride skips the normal part; without normals the stride is three.
            If CType(sourceFace, Face).HasNormals Then
                pointSlide = 6
            Else
                pointSlide = 3
            End If
            While pointIndex < CType(sourceFace, Face).OuterBoundaries.Length
                intPointList.Add(New IntPoint(CType(sourceFace, Face).OuterBoundaries(pointIndex) * clipperScale, CType(sourceFace, Face).OuterBoundaries(pointIndex + 1) * clipperScale))
                pointIndex = pointIndex + pointSlide
            End While

            ' Inner boundary points are appended to the same flat path after the outer points, so
            ' the result is one path and not separate polygons.
            If includeAllBoundaries Then
                For Each outerBoundary As Double() In CType(sourceFace, Face).InnerBoundaries
                    Dim outerBoundaryIterator As Integer = 0
                    While outerBoundaryIterator < outerBoundary.Length
                        intPointList.Add(New IntPoint(outerBoundary(outerBoundaryIterator) * clipperScale, outerBoundary(outerBoundaryIterator + 1) * clipperScale))
                        outerBoundaryIterator = outerBoundaryIterator + pointSlide
                    End While

                Next
            End If

            Return intPointList
        End Function
        ''' <summary>
        ''' Turns each Clipper path into a flat XYZ array with Z = 0, undoing the scale used in
        ''' ConvertToClipperPath.
        ''' </summary>
        Private Shared Function ConvertToFaces(ByVal solution As List(Of List(Of IntPoint)), ByVal includeNormalsToFaces As Boolean) As List(Of Face)
            Dim faces As New List(Of Face)
            Dim pointSetIndex As Integer = 0
            Dim boundaries As List(Of Double())
            Dim rescaleFactor As Double = 10000000
            ' The first value is overwritten at once; the factor actually used is the inverse of
            ' the 10,000,000 scale, so 15,000,000 maps back to 1.5.
            rescaleFactor = 0.0000001
            faces = New List(Of Face)
            boundaries = New List(Of Double())
            For Each clipperShape As List(Of IntPoint) In solution
                ' The array holds three values per point and is created before the orientation
                ' test, so its length never depends on that test.
                Dim pointCoordinates(clipperShape.Count * 3 - 1) As Double
                pointSetIndex = 0
                ' Points are copied only when Clipper.Orientation returns False; for other paths a
                ' face is still added, built from the all-zero array of the same length.
                If Not Clipper.Orientation(clipperShape) Then
                    For Each clipperShapePoint As IntPoint In clipperShape
                        pointCoordinates(pointSetIndex) = System.Math.Round(clipperShapePoint.X * rescaleFactor, 7)
                        pointCoordinates(pointSetIndex + 1) = System.Math.Round(clipperShapePoint.Y * rescaleFactor, 7)
                        pointCoordinates(pointSetIndex + 2) = 0
                        pointSetIndex = pointSetIndex + 3
                    Next
                End If

                ' One face is added per path, so the output count always equals the input path
                ' count.
                Dim clipperShapeBox As New Face(pointCoordinates, includeNormalsToFaces)
                faces.Add(clipperShapeBox)
            Next
            Return faces
        End Function
        ''' <summary>
        ''' Reads a Clipper PolyTree-style result. Each direct child of the root becomes an outer
        ''' contour, and that child's own children become its holes. Nodes nested deeper than those
        ''' two levels are not visited.
        ''' </summary>
        Private Shared Function GetFaceMultiHoleAware(ByVal rootNode As Object) As List(Of Face)
            ' The default value of the function.
            Dim faces As New List(Of Face)
            Dim pointIndex As Integer = 0
            Dim rescaleFactor As Double = 10000000
            rescaleFactor = 0.0000001
            faces = New List(Of Face)

            'Create the outer face.
            For Each parentPolyInTree As PolyNode In CType(rootNode, PolyNode).Childs
                ' Same rescaling as ConvertToFaces: Clipper integers times 0.0000001, rounded to 7
                ' decimals, with Z fixed at 0.
                Dim pointCoordinates(parentPolyInTree.Contour.Count * 3 - 1) As Double

                pointIndex = 0

                For Each point As IntPoint In parentPolyInTree.Contour
                    pointCoordinates(pointIndex) = System.Math.Round(point.X * rescaleFactor, 7)
                    pointCoordinates(pointIndex + 1) = System.Math.Round(point.Y * rescaleFactor, 7)
                    pointCoordinates(pointIndex + 2) = 0
                    pointIndex = pointIndex + 3
                Next

                Dim innerBoundaries As New List(Of Double())
                If parentPolyInTree.Childs.Count > 0 Then
                    For Each childPolyInTree As PolyNode In parentPolyInTree.Childs
                        Dim pointHoleCoordinates(childPolyInTree.Contour.Count * 3 - 1) As Double
                        Dim pointHoleIndex As Integer = 0
                        For Each point As IntPoint In childPolyInTree.Contour
                            pointHoleCoordinates(pointHoleIndex) = System.Math.Round(point.X * rescaleFactor, 7)
                            pointHoleCoordinates(pointHoleIndex + 1) = System.Math.Round(point.Y * rescaleFactor, 7)
                            pointHoleCoordinates(pointHoleIndex + 2) = 0
                            pointHoleIndex = pointHoleIndex + 3
                        Next
                        innerBoundaries.Add(pointHoleCoordinates)

                    Next
                End If

                ' The hole-aware Face constructor is used only when holes exist. Both branches
                ' pass False as the final argument, whatever the input was.
                If innerBoundaries.Count > 0 Then
                    Dim faceWithHole As New Face(pointCoordinates, innerBoundaries, False)
                    faces.Add(faceWithHole)
                Else
                    Dim faceWithHole As New Face(pointCoordinates, False)
                    faces.Add(faceWithHole)
                End If

            Next

            Return faces

        End Function
        'Machine Learning Case Specific'''''''''''''''''''''''''''''''
        Private Shared Function GetClipperType(ByVal operationType As BooleanOperationType) As ClipType
            ' Any operation type not listed below falls through and returns Nothing, which for an
            ' enum is its zero value.
            Dim result As ClipType = Nothing
            Select Case operationType
                Case BooleanOperationType.Difference
                    Return ClipType.ctDifference
                Case BooleanOperationType.Intersection
                    Return ClipType.ctIntersection
                ' InverseDifference is mapped to Clipper's exclusive-or operation.
                Case BooleanOperationType.InverseDifference
                    Return ClipType.ctXor
                Case BooleanOperationType.Union
                    Return ClipType.ctUnion
            End Select
            Return result
        End Function
        'Machine Learning Case Specific'''''''''''''''''''''''''''''''

#End Region


        ''' <summary>
        ''' Delegates to the overload that takes an extra Boolean, always passing False; volume and
        ''' area are filled by that overload.
        ''' </summary>
        Public Function TryGetVolumeAndArea(ByVal geometryName As String, ByRef volume As Double, ByRef area As Double) As Boolean
            Return TryGetVolumeAndArea(geometryName, False, volume, area)
        End Function

#End Region
    End Class
End Namespace
