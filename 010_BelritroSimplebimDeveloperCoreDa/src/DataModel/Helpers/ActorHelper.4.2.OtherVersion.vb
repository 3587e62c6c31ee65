Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

' Members of ActorHelper.4.2 that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    Private Shared Function CreateSimpleFace(model As Long, faceObject As Object, hasNormals As Boolean) As Long
        ' The outer loop is always closed here, whereas CreateFace lets the caller choose.
        Dim outerLoop As Long = CreateLoop(model, GetOuterBoundary(faceObject), True, hasNormals)
        Dim innerLoops As Long() = Nothing
        ' faceObject must be a Face, otherwise the cast throws. Without openings, Nothing is
        ' passed as the inner loops.
        If CType(faceObject, Face).InnerBoundaries.Count > 0 Then
            innerLoops = CreateInnerLoops(model, faceObject, False, True, hasNormals)
        End If
        Return CreateFaceInstance(model, outerLoop, innerLoops)
    End Function

End Class
End Namespace
