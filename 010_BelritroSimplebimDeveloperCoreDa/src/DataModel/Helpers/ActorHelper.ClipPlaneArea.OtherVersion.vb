Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Math.[Double]

' Members of ActorHelper.SurfacesByPosition.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

        '''-----------------------------------------------------------
        ''' <summary>
        ''' Gets the area of the intersection of a  clip plane with the Actor's surfaces.
        ''' </summary>
        ''' <param name="geometryName">
        ''' The geometry to use for the calculations.</param>
        ''' <param name="planePoint1">
        ''' Any point on the clip plane.</param>
        ''' <param name="planePoint2">
        ''' Any other point on the clip plane.</param>
        ''' <param name="planePoint3">
        ''' Any other (none collinear) point on the clip plane.</param>
        ''' <returns>
        ''' The surface area of the cut.</returns>
        '''-----------------------------------------------------------
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetAreaForClipPlane(geometryName As String,
                                            planePoint1 As Single(),
                                            planePoint2 As Single(),
                                            planePoint3 As Single()) As Double

            Dim area As Double
            Dim arrayData As ArrayGeometryData
            Dim success As Boolean
            Dim geometryData As IGeometryData
            Dim resultIndexCount As Long,
                resultVertexCount As Long,
                clipHandle As Long,
                status As Long
            Dim tCollection As Triangle3DWithNormalsCollection
            ' startIndex is never assigned, so it stays 0 and every branch writes the mesh to the
            ' start of the buffers.
            Dim startIndex As Long

            area = 0.0

            ' Nothing in a Double function yields 0.0, so a missing geometry looks the same as a
            ' plane that does not cut.
            If Not mActor.HasNamedGeometry(geometryName) Then Return Nothing

            'Make sure the buffers can hold the mesh of this actor
            EnsureVertexBuffer(mActor.VertexCount * 3)
            EnsureIndexBuffer(mActor.TriangleCount * 3)

            geometryData = CType(mActor.GetGeometryData(geometryName), IGeometryData)

            ' Whatever the storage type, the mesh ends up in the shared VertexBuffer and
            ' IndexBuffer. These buffers are then handed to the clipper.
            If mActor.StorageType = GeometryStorageType.Compressed Then

                Dim compressedData As CompressedGeometryData = CType(geometryData, CompressedGeometryData)
                compressedData.Decompress(CInt(startIndex), VertexBuffer, IndexBuffer)

            ElseIf mActor.StorageType = GeometryStorageType.Array Then

                Dim storedData As ArrayGeometryData = CType(geometryData, ArrayGeometryData)
                storedData.CopyTo(CInt(startIndex), VertexBuffer, IndexBuffer)

            Else

                'Build the array data from the triangles of the geometry
                arrayData = New ArrayGeometryData(CType(ToVertexLayout(mActor.VertexFormat), VertexLayout))
                ' This branch depends on the triangle collection being a
                ' Triangle3DWithNormalsCollection. The CType throws if it is not.
                tCollection = CType(GetTriangleCollection(geometryData), Triangle3DWithNormalsCollection)
                arrayData.AddTriangles(tCollection, tCollection.Count)
                arrayData.CopyTo(CInt(startIndex), VertexBuffer, IndexBuffer)

            End If

            clipHandle = 0
            ' A handle is created here and released on both the success path and the fallthrough
            ' path below.
            clipHandle = NativeClipper.CreateClipPlane(planePoint1(0), planePoint2(0), planePoint3(0), SizeDouble)
            NativeClipper.SetMesh(clipHandle, VertexBuffer, IndexBuffer)

            resultVertexCount = 0
            resultIndexCount = 0
            status = 0
            success = False

            ' The whole mesh is tested, from triangle 0 through TriangleCount.
            status = NativeClipper.TestIntersection(clipHandle, 0, mActor.TriangleCount)

            ' Only status values 2, 3, 4 and 6 go on to clipping. Any other value, including one
            ' not listed, leaves success False and returns 0.0.
            Select Case status
                Case 0
                    success = False
                Case 1
                    success = False
                Case 2
                    success = True
                Case 3
                    success = True
                Case 4
                    success = True
                Case 5
                    success = False
                Case 6
                    success = True
                Case 7
                    success = False
            End Select

            If success Then

                NativeClipper.Clip(clipHandle, 0, mActor.TriangleCount, resultVertexCount, resultIndexCount, 2)
                ' GetMesh overwrites the shared buffers with the clipped mesh, so their earlier
                ' contents are gone after this call.
                NativeClipper.GetMesh(clipHandle, VertexBuffer, IndexBuffer)

                ' The triangle count is the index count divided by three, for example 36 indices
                ' give 12 triangles. The / operator yields a Double, and CLng rounds it back to a
                ' whole number.
                area = NativeClipper.GetArea(clipHandle, 0, CLng(resultIndexCount / 3))

                NativeClipper.Release(clipHandle)

                Return area

            End If

            NativeClipper.Release(clipHandle)

            Return 0.0

        End Function

End Class
End Namespace
