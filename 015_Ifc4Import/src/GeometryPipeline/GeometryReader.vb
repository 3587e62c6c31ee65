' Reads placement data, matrices and line or triangle geometry for model instances through the
' Engine, ListAccessor and ActorHelper calls, and turns them into Matrix4 values, ColorChannels
' records and ActorNode geometry sources. VisitGeometry walks an instance tree depth first and
' calls TryReadPlacementData on each node. It writes into ByRef matrix and meter values that the
' whole walk shares, so later nodes overwrite earlier ones. TryReadTransform and TryReadPlacement
' build 4x4 matrices with the translation in the fourth row, TryReadGeometry returns a triangle
' GeometryContext, and BuildMesh chains line segments into strips. Translations and triangle
' vertex positions are converted from SourceUnit to TargetUnit when ConvertUnits is set.
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.Units
Imports ColorMath
Imports Contexts
Imports GridLines
Imports Ifc2
Imports Interop
Imports LineStrips
Imports ShapeCollections

Namespace GeometryPipeline

    Friend Partial Class GeometryReader

        ''' <summary>
        ''' Instance type codes compared with Engine.GetInstanceType in VisitGeometry;
        ''' ProductCountLimit is used here only as such a code.
        ''' </summary>
        Friend Shared ProductCountLimit As Long
        Friend Shared BeamTypeCode As Long
        Friend Shared ColumnTypeCode As Long
        Friend Shared ElementTypeCode As Long
        ''' <summary>
        ''' Keys naming the child list that VisitGeometry follows: RelatedListKey for two instance
        ''' types, ChildCountKey2 and ChildListKey for one each.
        ''' </summary>
        Friend Shared ChildListKey As Long
        Friend Shared RelatedListKey As Long
        Friend Shared ChildCountKey2 As Long
        ''' <summary>
        ''' Key for the value that ends up in meter, read both inside TryReadPlacementData and by
        ''' the leaf fallback in VisitGeometry.
        ''' </summary>
        Friend Shared PropertyCodeP As Long
        ''' <summary>
        ''' ProfileKey through PropertyCodeX form the chain TryReadPlacementData follows: ProfileKey
        ''' on the instance, HeaderKey on that result, then four keys on the placement instance.
        ''' </summary>
        Friend Shared ProfileKey As Long
        Friend Shared HeaderKey As Long
        Friend Shared HeaderCountKey As Long
        Friend Shared FirstVectorKey As Long
        Friend Shared PropertyCodeW As Long
        Friend Shared PropertyCodeX As Long
        ''' <summary>
        ''' An instance of MatrixTypeCode is redirected through NestedKey in TryReadPlacement; any
        ''' other instance reaches its value holder through MatrixKey.
        ''' </summary>
        Friend Shared MatrixTypeCode As Long
        Friend Shared MatrixKey As Long
        Friend Shared NestedKey As Long
        ''' <summary>
        ''' Keys for the twelve values in TryReadPlacement; go by the reads there, not the names, to
        ''' see which entry each fills, e.g. OffsetXKey fills m12 and PropertyCodeCB fills the
        ''' translation entry m41.
        ''' </summary>
        Friend Shared PropertyCodeBS As Long
        Friend Shared OffsetXKey As Long
        Friend Shared OffsetYKey As Long
        Friend Shared OffsetZKey As Long
        Friend Shared PropertyCodeBW As Long
        Friend Shared AxisXKey As Long
        Friend Shared AxisYKey As Long
        Friend Shared AxisZKey As Long
        Friend Shared PropertyCodeCA As Long
        Friend Shared PropertyCodeCB As Long
        Friend Shared PropertyCodeCC As Long
        Friend Shared ExtentKey As Long
        ''' <summary>
        ''' When ConvertUnits is True, every translation entry and triangle vertex coordinate read
        ''' in this file goes through Application.UnitUtility.ConvertMeasureValue from SourceUnit to
        ''' TargetUnit.
        ''' </summary>
        Private Shared SourceUnit As LengthUnit
        Private Shared TargetUnit As LengthUnit
        Private Shared ConvertUnits As Boolean

        ''' <summary>
        ''' Depth-first walk from guid. The four typed branches differ only in the key of the child
        ''' list they recurse into. Since matrix and meter are ByRef and shared through recursion, a
        ''' child's successful read replaces its parent's, so after the walk they hold the last
        ''' placement read in visit order. In the typed branches meter changes only when the
        ''' placement read succeeds with a non-zero code.
        ''' </summary>
        Private Shared Sub VisitGeometry(ByVal guid As Long, ByVal level As Long, ByRef matrix As ColorChannels, ByRef meter As Long)
            If Engine.GetInstanceType(guid) = ProductCountLimit Then
                Dim placement As ColorChannels = Nothing
                Dim code As Long = 0L
                If TryReadPlacementData(guid, placement, code) Then
                    matrix = placement
                    If code <> 0L Then
                        meter = code
                    End If
                End If
                Dim children As Long() = Nothing
                Dim count As Long = 0L
                ' The child array and its count come from one read; if it fails the node gets no
                ' recursion and keeps only its own placement.
                If TryReadLongArray(guid, RelatedListKey, children, count) Then
                    For i As Integer = 0 To count - 1
                        VisitGeometry(children(i), level + 1L, matrix, meter)
                    Next
                End If
            ElseIf Engine.GetInstanceType(guid) = BeamTypeCode Then
                Dim children As Long() = Nothing
                Dim count As Long = 0L
                Dim placement As ColorChannels = Nothing
                Dim code As Long = 0L
                If TryReadPlacementData(guid, placement, code) Then
                    matrix = placement
                    If code <> 0L Then
                        meter = code
                    End If
                End If
                If TryReadLongArray(guid, ChildCountKey2, children, count) Then
                    For i As Integer = 0 To count - 1
                        VisitGeometry(children(i), level + 1L, matrix, meter)
                    Next
                End If
            ElseIf Engine.GetInstanceType(guid) = ColumnTypeCode Then
                Dim children As Long() = Nothing
                Dim count As Long = 0L
                Dim placement As ColorChannels = Nothing
                Dim code As Long = 0L
                If TryReadPlacementData(guid, placement, code) Then
                    matrix = placement
                    If code <> 0L Then
                        meter = code
                    End If
                End If
                If TryReadLongArray(guid, ChildListKey, children, count) Then
                    For i As Integer = 0 To count - 1
                        VisitGeometry(children(i), level + 1L, matrix, meter)
                    Next
                End If
            ElseIf Engine.GetInstanceType(guid) = ElementTypeCode Then
                Dim children As Long() = Nothing
                Dim count As Long = 0L
                Dim placement As ColorChannels = Nothing
                Dim code As Long = 0L
                If TryReadPlacementData(guid, placement, code) Then
                    matrix = placement
                    If code <> 0L Then
                        meter = code
                    End If
                End If
                If TryReadLongArray(guid, RelatedListKey, children, count) Then
                    For i As Integer = 0 To count - 1
                        VisitGeometry(children(i), level + 1L, matrix, meter)
                    Next
                End If
            Else
                ' Leaf case: code is tested outside the success check because TryReadPlacementData
                ' may write meter and then fail further down its chain; that value is still kept.
                ' If the instance has no ProfileKey, TryReadPlacementData returns before reading
                ' PropertyCodeP, code stays 0, and the fallback below reads the same key directly.
                Dim placement As ColorChannels = Nothing
                Dim code As Long = 0L
                If TryReadPlacementData(guid, placement, code) Then
                    matrix = placement
                End If
                If code <> 0L Then
                    meter = code
                Else
                    Dim value As Long = 0L
                    If TryReadLong(guid, PropertyCodeP, value) Then
                        meter = value
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' ListAccessor.GetMatrix returns zero when it has no matrix for this guid and level;
        ''' matrix is then left as the caller passed it. Only m41, m42 and m43 are unit-converted,
        ''' so the translation sits in the fourth row and the other twelve entries are kept as read.
        ''' </summary>
        Private Shared Function TryReadTransform(ByVal guid As Long, ByVal level As Long, ByRef matrix As Matrix4) As Boolean
            Dim m11 As Double = 0.0
            Dim m12 As Double = 0.0
            Dim m13 As Double = 0.0
            Dim m14 As Double = 0.0
            Dim m21 As Double = 0.0
            Dim m22 As Double = 0.0
            Dim m23 As Double = 0.0
            Dim m24 As Double = 0.0
            Dim m31 As Double = 0.0
            Dim m32 As Double = 0.0
            Dim m33 As Double = 0.0
            Dim m34 As Double = 0.0
            Dim m41 As Double = 0.0
            Dim m42 As Double = 0.0
            Dim m43 As Double = 0.0
            Dim m44 As Double = 0.0
            If ListAccessor.GetMatrix(guid, level, m11, m12, m13, m14, m21, m22, m23, m24, m31, m32, m33, m34, m41, m42, m43, m44) <> 0L Then
                If ConvertUnits Then
                    m41 = Application.UnitUtility.ConvertMeasureValue(m41, DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                    m42 = Application.UnitUtility.ConvertMeasureValue(m42, DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                    m43 = Application.UnitUtility.ConvertMeasureValue(m43, DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                End If
                matrix = New Matrix4(m11, m12, m13, m14, m21, m22, m23, m24, m31, m32, m33, m34, m41, m42, m43, m44)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds a placement from up to twelve values, each defaulting to identity (1.0 on the
        ''' diagonal, 0.0 elsewhere), with the fourth column fixed at 0, 0, 0, 1. flag stays True
        ''' only if none of the twelve reads succeed, and then the function returns False instead of
        ''' an identity matrix. Example: only ExtentKey found, as 3.0, conversion off: result is
        ''' identity with m43 = 3.0 and True.
        ''' </summary>
        Private Shared Function TryReadPlacement(ByVal guid As Long, ByRef matrix As Matrix4) As Boolean
            Dim m11 As Double = 0.0
            Dim m12 As Double = 0.0
            Dim m13 As Double = 0.0
            Dim m21 As Double = 0.0
            Dim m22 As Double = 0.0
            Dim m23 As Double = 0.0
            Dim m31 As Double = 0.0
            Dim m32 As Double = 0.0
            Dim m33 As Double = 0.0
            Dim m41 As Double = 0.0
            Dim m42 As Double = 0.0
            Dim m43 As Double = 0.0
            Dim source As Long = 0L
            Dim flag As Boolean = True
            ' A MatrixTypeCode instance supplies no values itself; its first NestedKey value is
            ' followed recursively, and if that key is absent the whole read fails.
            If Engine.GetInstanceType(guid) = MatrixTypeCode Then
                Dim nested As Long = 0L
                If TryReadFirstLong(guid, NestedKey, nested) Then
                    Return TryReadPlacement(nested, matrix)
                End If
                Return False
            End If
            If Not TryReadFirstLong(guid, MatrixKey, source) Then
                Return False
            End If
            If Not TryReadDouble(source, PropertyCodeBS, m11) Then
                m11 = 1.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, OffsetXKey, m12) Then
                m12 = 0.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, OffsetYKey, m13) Then
                m13 = 0.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, OffsetZKey, m21) Then
                m21 = 0.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, PropertyCodeBW, m22) Then
                m22 = 1.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, AxisXKey, m23) Then
                m23 = 0.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, AxisYKey, m31) Then
                m31 = 0.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, AxisZKey, m32) Then
                m32 = 0.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, PropertyCodeCA, m33) Then
                m33 = 1.0
            Else
                flag = False
            End If
            If Not TryReadDouble(source, PropertyCodeCB, m41) Then
                m41 = 0.0
            Else
                ' Only read translation values are converted; the 0.0 defaults need no conversion.
                If ConvertUnits Then
                    m41 = Application.UnitUtility.ConvertMeasureValue(m41, DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                End If
                flag = False
            End If
            If Not TryReadDouble(source, PropertyCodeCC, m42) Then
                m42 = 0.0
            Else
                If ConvertUnits Then
                    m42 = Application.UnitUtility.ConvertMeasureValue(m42, DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                End If
                flag = False
            End If
            If Not TryReadDouble(source, ExtentKey, m43) Then
                m43 = 0.0
            Else
                If ConvertUnits Then
                    m43 = Application.UnitUtility.ConvertMeasureValue(m43, DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                End If
                flag = False
            End If
            If Not flag Then
                matrix = New Matrix4(m11, m12, m13, 0.0, m21, m22, m23, 0.0, m31, m32, m33, 0.0, m41, m42, m43, 1.0)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Copies into a new four-element array; a shorter input leaves trailing zeros, e.g. {1.5,
        ''' 2.5} becomes {1.5, 2.5, 0, 0}.
        ''' </summary>
        Private Shared Function CopyArray(ByVal array As Double()) As Double()
            Dim result(3) As Double
            Dim num As Integer = 0
            While num < array.Length
                result(num) = array(num)
                num += 1
            End While
            Return result
        End Function

        ''' <summary>
        ''' Reads the instance's line segments face by face and joins consecutive segments into
        ''' polylines. coordinates holds flattened X, Y, Z points and indices holds the point count
        ''' of each strip. The total vertex and index counts from CalculateInstance are passed
        ''' through unchanged. addTformedInst selects a GridLineSource tagged with tformedInstanceID
        ''' over a plain LineStripSource. Returns False when there is no usable line data.
        ''' </summary>
        Private Shared Function BuildMesh(ByVal guid As Long, ByVal addTformedInst As Boolean, ByVal tformedInstanceID As String, ByVal addUniqueVertices As Boolean, ByRef geom As ActorNode) As Boolean
            Dim vertexCount As Long = 0L
            Dim indexCount As Long = 0L
            Dim vertexTotal As Long = 0L
            Dim indexTotal As Long = 0L
            Dim transformCount As Long = 0L
            If addUniqueVertices Then
                Engine.SetUniqueVertexFormat(guid)
            End If
            ' The totals returned here size both buffers below.
            Engine.CalculateInstance(guid, vertexTotal, indexTotal, transformCount)
            ' Bails out only when both totals are below 2; 1 vertex with 4 indices still
            ' continues.
            If vertexTotal < 2L AndAlso indexTotal < 2L Then
                Return False
            End If

            ' Six doubles per vertex; only the first three, the position, are read below. Indices
            ' in sort are vertex numbers, so vertex n starts at values(n * 6).
            Dim values As Double() = New Double(CInt(vertexTotal) * 6 - 1) {}
            Dim sort As Integer() = New Integer(CInt(indexTotal) - 1) {}
            ' Both arrays stay pinned while the Engine buffer updates receive their raw addresses,
            ' so the garbage collector cannot move them during those calls.
            Dim handle As GCHandle = GCHandle.Alloc(values, GCHandleType.Pinned)
            Dim handle2 As GCHandle = GCHandle.Alloc(sort, GCHandleType.Pinned)
            Engine.UpdateVertexBuffer(guid, handle.AddrOfPinnedObject())
            Engine.UpdateIndexBuffer(guid, handle2.AddrOfPinnedObject())
            handle.Free()
            handle2.Free()
            indexCount = System.Convert.ToInt32(indexTotal)
            vertexCount = System.Convert.ToInt32(vertexTotal)

            Dim lastVertex As Vertex3D = Nothing
            Dim startTriangles As Long = 0L
            Dim noTriangles As Long = 0L
            Dim startFacePolygons As Long = 0L
            Dim noFacePolygons As Long = 0L
            Dim noConceptualFacePolygons As Long = 0L
            Dim startConceptualFacePolygons As Long = 0L
            Dim startLines As Long = 0L
            Dim noLines As Long = 0L

            Dim faceCount As Long = Engine.GetConceptualFaceCount(guid)
            Dim counts As New List(Of Integer)()
            Dim points As New List(Of Vertex3D)()
            Dim lastFace As Long = faceCount - 1L
            Dim face As Long = 0L
            While face <= lastFace
                Dim startPoints As Long = 0L
                Dim noPoints As Long = 0L
                Engine.GetConceptualFace(guid, face, startTriangles, noTriangles, startLines, noLines, startPoints, noPoints, startFacePolygons, noFacePolygons, startConceptualFacePolygons, noConceptualFacePolygons)
                ' indexCount does not change in the loop, so this exits on an empty index buffer
                ' at the first face. With zero faces the loop never runs and the empty-points
                ' check below returns False.
                If indexCount = 0L Then
                    Return False
                End If
                Dim lineCount As Integer = System.Convert.ToInt32(noLines)
                Dim lineStart As Integer = System.Convert.ToInt32(startLines)
                Dim k As Integer = 0
                Dim first As Boolean = True
                Dim stripLength As Integer = 0
                ' Each segment is a pair of index entries, hence the step of 2. A segment whose
                ' start equals the previous end extends the current strip; otherwise the strip
                ' length is recorded and a new strip begins. Example: pairs (A,B),(B,C),(D,E) give
                ' points A,B,C,D,E and counts 3 then 2. first is reset for every face, so strips
                ' never join across faces.
                While k < lineCount
                    Dim startVertex As New Vertex3D(values(sort(lineStart + k) * 6), values(sort(lineStart + k) * 6 + 1), values(sort(lineStart + k) * 6 + 2))
                    Dim endVertex As New Vertex3D(values(sort(lineStart + k + 1) * 6), values(sort(lineStart + k + 1) * 6 + 1), values(sort(lineStart + k + 1) * 6 + 2))
                    If first Then
                        lastVertex = endVertex
                        points.Add(startVertex)
                        points.Add(endVertex)
                        stripLength = 2
                        first = False
                    ElseIf lastVertex = startVertex Then
                        points.Add(endVertex)
                        lastVertex = endVertex
                        stripLength += 1
                    Else
                        counts.Add(stripLength)
                        lastVertex = endVertex
                        points.Add(startVertex)
                        points.Add(endVertex)
                        stripLength = 2
                    End If
                    ' Records the open strip at the face's last pair; a face with no lines adds
                    ' nothing.
                    If k = lineCount - 2 Then
                        counts.Add(stripLength)
                    End If
                    k += 2
                End While
                face += 1L
            End While

            ' No face produced a segment, so there is no line geometry to return.
            If points.Count <= 0 Then
                Return False
            End If

            ' Points are flattened to X, Y, Z triples in insertion order, matching the per-strip
            ' counts in indices.
            Dim coordinates As Double() = New Double(points.Count * 3 - 1) {}
            Dim indices As Integer() = New Integer(counts.Count - 1) {}
            Dim num As Integer = 0
            For Each current As Vertex3D In points
                coordinates(num) = current.X
                coordinates(num + 1) = current.Y
                coordinates(num + 2) = current.Z
                num += 3
            Next
            num = 0
            For Each current2 As Integer In counts
                indices(num) = current2
                num += 1
            Next
            If addTformedInst Then
                geom = New GridLineSource(coordinates, indices, System.Convert.ToInt32(vertexCount), System.Convert.ToInt32(indexCount), Nothing, tformedInstanceID)
            Else
                geom = New LineStripSource(coordinates, indices, System.Convert.ToInt32(vertexCount), System.Convert.ToInt32(indexCount), Nothing)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Gets triangle arrays for the instance from ActorHelper and wraps them in a
        ''' GeometryContext with no normals array and no transform. bytesFilled is used as the
        ''' vertex count, bytesFilled2 and bytesFilled3 as index counts and bytesFilled4 for colors.
        ''' </summary>
        Private Shared Function TryReadGeometry(ByVal guid As Long, ByRef giArr As ActorNode) As Boolean
            Dim vertices As Double() = Nothing
            Dim trIdx As Integer() = Nothing
            Dim mtrIdx As Integer() = Nothing
            Dim colors As Integer() = Nothing
            Dim bytesFilled As Integer = 0
            Dim bytesFilled2 As Integer = 0
            Dim bytesFilled3 As Integer = 0
            Dim bytesFilled4 As Integer = 0

            If Not ActorHelper.TryGetGeometryArraysForOwlInstance(guid, True, bytesFilled, bytesFilled2, bytesFilled3, bytesFilled4, vertices, trIdx, mtrIdx, colors) Then
                Return False
            End If

            If ConvertUnits Then
                Dim scaleVertices As Integer = 0
                Dim specialNumber As Integer = 0
                Dim scaleLoop As Integer = 0
                ' Vertices use a stride of 6 and only the first three of each group are converted;
                ' e.g. bytesFilled = 2 gives 12 values, converting entries 0 to 2 and 6 to 8.
                specialNumber = System.Convert.ToInt32(bytesFilled * 6)
                scaleLoop = 6
                Do Until scaleVertices >= specialNumber
                    vertices(scaleVertices) = Application.UnitUtility.ConvertMeasureValue(vertices(scaleVertices), DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                    vertices(scaleVertices + 1) = Application.UnitUtility.ConvertMeasureValue(vertices(scaleVertices + 1), DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                    vertices(scaleVertices + 2) = Application.UnitUtility.ConvertMeasureValue(vertices(scaleVertices + 2), DirectCast(SourceUnit, UnitDefinitionBase), DirectCast(TargetUnit, UnitDefinitionBase))
                    scaleVertices += scaleLoop
                Loop
            End If

            ' Geometry counts as present only when bytesFilled3 is positive; otherwise the arrays
            ' are dropped and False is returned.
            If bytesFilled3 > 0 Then
                giArr = New GeometryContext(vertices, CType(Nothing, Double()), trIdx, mtrIdx, colors, CLng(bytesFilled), 0L, CLng(bytesFilled2), CLng(bytesFilled3), CLng(bytesFilled4), CType(Nothing, Matrix4))
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Follows ProfileKey, then HeaderKey, then four keys on the placement instance, storing
        ''' one result in each ColorChannels channel. A missing link at any step returns False and
        ''' leaves matrix unchanged.
        ''' </summary>
        Private Shared Function TryReadPlacementData(ByVal guid As Long, ByRef matrix As ColorChannels, ByRef meter As Long) As Boolean
            Dim profile As Long = 0L
            If Not TryReadFirstLong(guid, ProfileKey, profile) Then
                Return False
            End If
            ' meter is written before any later step can fail, and the result is ignored, so meter
            ' keeps the caller's value when the key is absent. VisitGeometry's leaf branch depends
            ' on this ordering.
            TryReadLong(guid, PropertyCodeP, meter)
            Dim tempValue = New ColorChannels()
            Dim placement As Long = 0L
            If Not TryReadFirstLong(profile, HeaderKey, placement) Then
                Return False
            End If
            Dim num2 As Long = 0L
            If Not TryReadFirstLong(placement, HeaderCountKey, num2) Then
                Return False
            End If
            tempValue.Red = DirectCast(BoxLong(num2), Double())
            Dim num3 As Long = 0L
            If Not TryReadFirstLong(placement, FirstVectorKey, num3) Then
                Return False
            End If
            tempValue.Green = ReadTransformArray(num3)
            Dim num4 As Long = 0L
            If Not TryReadFirstLong(placement, PropertyCodeW, num4) Then
                Return False
            End If
            tempValue.Blue = ReadTransformArray(num4)
            Dim num5 As Long = 0L
            If Not TryReadFirstLong(placement, PropertyCodeX, num5) Then
                Return False
            End If
            tempValue.Alpha = ReadTransformArray(num5)
            ' matrix is assigned only after all five reads have succeeded.
            matrix = tempValue
            Return True
        End Function

    End Class
End Namespace
