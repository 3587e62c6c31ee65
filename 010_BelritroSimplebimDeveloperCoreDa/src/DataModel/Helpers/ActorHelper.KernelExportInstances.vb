' Builds geometry-kernel objects: a face made of edge objects from a flat list of point
' coordinates, and instances that point at an existing kernel object, either with an optional list
' of further references or with a transform object filled from a numeric array. Each helper looks
' up its class and property handles by name on the given kernel. It then creates new instances,
' writes data or object properties on them and returns the new instance handle to the caller. The
' helpers share no state, and each call creates new kernel instances.
Imports Belritro.simplebim.Developer.Core.DataCube.DataCube.DataModel.Analytics.AnalyticsExtension
Imports Belritro.simplebim.Developer.Core.DataCube.DataCube.DataModel.Objects.GenericElements
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Elementary
Imports Belritro.simplebim.Developer.Core.DataCube.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataCube.DataModel.Analytics
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.DataCube.DataModel.Objects

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper
#Region "Private methods"

        ''' <summary>
        ''' Turns ids, read as x, y, z triples, into one face whose edges join consecutive points.
        ''' Each edge stores six doubles with both z values written as 0.0, so the third value of
        ''' every triple is never read. ids needs at least three values, because the first and last
        ''' point are compared before the loop runs.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function CreateCubistObjectFromStepPolyhedralBrepFace(ByVal kernelID As Long, ByVal ids() As Double) As Long
            Dim classCubistFace As Long = GeometryKernel.GetClassByName(kernelID, "CBB.PolyhedralFace")
            Dim classCubistEdge As Long = GeometryKernel.GetClassByName(kernelID, "CBB.Unresolved43570")
            Dim propertyFaceEdges As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43588")
            Dim propertyEdgeCoord As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43610")
            Dim objCubistFace As Long = GeometryKernel.CreateInstance(classCubistFace, String.Empty)
            Dim k As Integer = 0
            Dim y As Integer = 0
            ' One slot per point. CInt rounds the division, so a length not divisible by three
            ' still gives a whole count, and ReDim below trims the slots that stay unused.
            Dim edges(CInt(ids.Length / 3) - 1) As Long
            Dim lenids0 As Integer = ids.Length - 1
            Dim isClosed As Boolean = False
            ' The face counts as closed when the triple starting at Length - 3 repeats the first
            ' point's x and y; z is not compared. A lone triple compares with itself, so it counts
            ' as closed, the loop never runs and the face gets an empty edge list.
            If ids(0) = ids(lenids0 - 2) AndAlso ids(1) = ids(lenids0 - 1) Then
                isClosed = True
            End If

            ' k steps three values per point and y one slot per edge. With 12 values the loop runs
            ' for k = 0, 3 and 6, and also for k = 9 when the face is open.
            While k < lenids0 - 3 OrElse (Not isClosed AndAlso k < lenids0)
                Dim objCubistEdge As Long = GeometryKernel.CreateInstance(classCubistEdge, String.Empty)
                ' A closed list already repeats its start point, so each edge simply joins point k
                ' to point k + 1.
                If isClosed Then
                    GeometryKernel.SetDataTypeProperty(objCubistEdge, propertyEdgeCoord, New Double() {ids(k), ids(k + 1), 0.0, ids(k + 3), ids(k + 4), 0.0}, 6)
                ElseIf k <> lenids0 - 2 Then
                    GeometryKernel.SetDataTypeProperty(objCubistEdge, propertyEdgeCoord, New Double() {ids(k), ids(k + 1), 0.0, ids(k + 3), ids(k + 4), 0.0}, 6)
                Else
                    GeometryKernel.SetDataTypeProperty(objCubistEdge, propertyEdgeCoord, New Double() {ids(k), ids(k + 1), 0.0, ids(0), ids(1), 0.0}, 6)
                End If
                edges(y) = objCubistEdge
                y += 1
                k += 3
            End While

            ' y is the number of edges made. With 12 closed values it is 3, so the four-slot array
            ' drops its unused last slot before the edges are attached to the face in order.
            ReDim Preserve edges(y - 1)
            GeometryKernel.SetObjectTypeProperty(objCubistFace, propertyFaceEdges, edges, edges.Length)
            Return objCubistFace
        End Function

        ''' <summary>
        ''' Creates an instance that points at referenceID and, when references holds at least one
        ''' element, also at that list. When references is not Nothing it must be a Long array,
        ''' because it is cast directly and any other type fails the cast.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function CreateInstanceWithReferences(ByVal kernelID As Long, ByVal referenceID As Long, ByVal references As Object) As Long
            Dim classObject As Long = GeometryKernel.GetClassByName(kernelID, "CBB.Unresolved43626")
            Dim propertyReference As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43642")
            Dim propertyReferences As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43670")
            Dim objInstance As Long = GeometryKernel.CreateInstance(classObject, String.Empty)
            Dim referenceIDs As Long() = {referenceID}
            ' The single reference is always set, wrapped in a one-element array because the
            ' object-property setter takes an array together with its count.
            GeometryKernel.SetObjectTypeProperty(objInstance, propertyReference, referenceIDs, 1)
            If references IsNot Nothing Then
                If DirectCast(references, Array).Length > 0 Then
                    GeometryKernel.SetObjectTypeProperty(objInstance, propertyReferences, DirectCast(references, Long()), DirectCast(references, Array).Length)
                End If
            End If
            Return objInstance
        End Function

        ''' <summary>
        ''' Creates an instance that points at referenceID through one property and at a new
        ''' transform object through another. transform must be a Double array with at least 15
        ''' entries. Twelve entries are copied, each through bfn, into separate one-value
        ''' properties, and indices 3, 7 and 11 are never read.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function CreateInstanceWithTransform(ByVal kernelID As Long, ByVal referenceID As Long, ByVal transform As Object) As Long
            Dim classObject As Long = GeometryKernel.GetClassByName(kernelID, "CBB.Unresolved43700")
            Dim classTransform As Long = GeometryKernel.GetClassByName(kernelID, "CBB.Unresolved43732")
            Dim propertyReference As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43748")
            Dim propertyTransform As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43764")
            Dim propertyValue0 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43780")
            Dim propertyValue1 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43790")
            Dim propertyValue2 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43800")
            Dim propertyValue4 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43810")
            Dim propertyValue5 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43820")
            Dim propertyValue6 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43830")
            Dim propertyValue8 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43840")
            Dim propertyValue9 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43850")
            Dim propertyValue10 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43860")
            Dim propertyValue12 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43870")
            Dim propertyValue13 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43880")
            Dim propertyValue14 As Long = GeometryKernel.GetPropertyByName(kernelID, "CBB.Unresolved43890")
            Dim objInstance As Long = GeometryKernel.CreateInstance(classObject, String.Empty)
            Dim objTransform As Long = GeometryKernel.CreateInstance(classTransform, String.Empty)
            ' Each write passes a count of 1, so a single value goes into each property, and each
            ' index pairs with the handle of the same number looked up above.
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue0, bfn(DirectCast(transform, Double())(0)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue1, bfn(DirectCast(transform, Double())(1)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue2, bfn(DirectCast(transform, Double())(2)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue4, bfn(DirectCast(transform, Double())(4)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue5, bfn(DirectCast(transform, Double())(5)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue6, bfn(DirectCast(transform, Double())(6)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue8, bfn(DirectCast(transform, Double())(8)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue9, bfn(DirectCast(transform, Double())(9)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue10, bfn(DirectCast(transform, Double())(10)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue12, bfn(DirectCast(transform, Double())(12)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue13, bfn(DirectCast(transform, Double())(13)), 1)
            GeometryKernel.SetDataTypeProperty(objTransform, propertyValue14, bfn(DirectCast(transform, Double())(14)), 1)
            Dim transformIDs As Long() = {objTransform}
            Dim referenceIDs As Long() = {referenceID}
            ' The transform is linked before the reference. Both are stored as one-element object
            ' lists on the new instance, and only that instance's handle is returned.
            GeometryKernel.SetObjectTypeProperty(objInstance, propertyTransform, transformIDs, 1)
            GeometryKernel.SetObjectTypeProperty(objInstance, propertyReference, referenceIDs, 1)
            Return objInstance
        End Function

#End Region
    End Class
End Namespace
