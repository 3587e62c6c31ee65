' Turns each inner boundary of a Face into a polygon instance in the model and returns the handles
' in the order of the boundaries.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

' Members of ActorHelper.ExtrudedPolygon.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' face must cast to Face. flag goes unchanged to CreatePolygonInstance, whose third argument
    ''' is always True here.
    ''' </summary>
    Private Shared Function CreateInnerBoundaryInstances(ByVal owlModel As Long, ByVal face As Object, ByVal flag As Boolean) As Long()
        Dim index As Integer
        Dim instances() As Long
        ' Bound Count - 1 gives one slot per boundary; with no boundaries the array is empty.
        ReDim instances(DirectCast(face, Face).InnerBoundaries.Count - 1)
        index = 0
        For Each boundaryPoints As Double() In DirectCast(face, Face).InnerBoundaries
            Dim boundaryInstance As Long = 0
            boundaryInstance = CreatePolygonInstance(owlModel, boundaryPoints, True, flag)
            instances(index) = boundaryInstance
            index += 1
        Next
        Return instances
    End Function

End Class
End Namespace
