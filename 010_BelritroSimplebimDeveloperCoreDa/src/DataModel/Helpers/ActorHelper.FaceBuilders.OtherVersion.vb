' Builds one face instance in a model from a Face passed as Object. An outer loop is made from the
' face's outer boundary, and one loop is made for each inner boundary when there are any;
' CreateFaceInstance then joins them. CreateSimpleFace and CreateFace both send inner boundaries
' to CreateInnerLoops, which fills an array of loop handles in the order of InnerBoundaries. Every
' faceObject must cast to Face, or CType throws InvalidCastException.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

' Members of ActorHelper.FacesByDirection.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Never converts coordinates and always closes both the outer and inner loops; hasNormals
    ''' comes from the caller, not from the face.
    ''' </summary>
    Private Shared Function CreateSimpleFace(model As Long, faceObject As Object, hasNormals As Boolean) As Long
        Dim outerLoop As Long = CreateLoop(model, GetOuterBoundary(faceObject), True, hasNormals)
        ' Stays Nothing when the face has no inner boundaries, so CreateFaceInstance gets Nothing
        ' rather than an empty array.
        Dim innerLoops As Long() = Nothing
        If CType(faceObject, Face).InnerBoundaries.Count > 0 Then
            innerLoops = CreateInnerLoops(model, faceObject, False, True, hasNormals)
        End If
        Return CreateFaceInstance(model, outerLoop, innerLoops)
    End Function

    ''' <summary>
    ''' Unlike CreateSimpleFace, this reads the normal flag from the face itself. The caller chooses
    ''' whether coordinates are converted, whether inner boundaries are kept and whether loops are
    ''' closed.
    ''' </summary>
    Private Shared Function CreateFace(model As Long, faceObject As Object, convertCoordinates As Boolean, includeInnerBoundaries As Boolean, closeLoop As Boolean) As Long
        Dim outerCoordinates As Double()
        If convertCoordinates Then
            outerCoordinates = CType(ConvertBoundary(GetOuterBoundary(faceObject), False, True, GetHasNormals(faceObject)), Double())
        Else
            outerCoordinates = CType(GetOuterBoundary(faceObject), Double())
        End If
        Dim outerLoop As Long = CreateLoop(model, outerCoordinates, closeLoop, GetHasNormals(faceObject))
        Dim innerLoops As Long() = Nothing
        ' With includeInnerBoundaries False, inner boundaries are dropped even when the face has
        ' some.
        If includeInnerBoundaries Then
            If CType(faceObject, Face).InnerBoundaries.Count > 0 Then
                innerLoops = CreateInnerLoops(model, faceObject, convertCoordinates, closeLoop, GetHasNormals(faceObject))
            End If
        End If
        Return CreateFaceInstance(model, outerLoop, innerLoops)
    End Function

    Private Shared Function CreateInnerLoops(model As Long, faceObject As Object, convertCoordinates As Boolean, closeLoop As Boolean, hasNormals As Boolean) As Long()
        ' A VB array bound is the last index, so Count - 1 gives exactly Count slots. For example,
        ' 3 boundaries give bound 2 and slots 0 to 2.
        Dim innerLoops(CType(faceObject, Face).InnerBoundaries.Count - 1) As Long
        Dim index As Integer = 0
        For Each innerBoundary As Double() In CType(faceObject, Face).InnerBoundaries
            Dim coordinates As Double()
            If convertCoordinates Then
                coordinates = CType(ConvertBoundary(innerBoundary, False, True, hasNormals), Double())
            Else
                coordinates = innerBoundary
            End If
            Dim loopInstance As Long = 0
            loopInstance = CreateLoop(model, coordinates, closeLoop, hasNormals)
            ' index follows the For Each order, so loop handle i belongs to inner boundary i.
            innerLoops(index) = loopInstance
            index += 1
        Next
        Return innerLoops
    End Function

End Class
End Namespace
