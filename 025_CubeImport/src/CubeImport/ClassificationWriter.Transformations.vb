' Turns an instance's placement from the IFC engine into matrices and applies them to interleaved
' vertex buffers. GetInstanceTransformation reads the engine's 4x4 matrix and fills a
' caller-supplied 16-element array. It also builds a rotation-only matrix and a model matrix that
' first undoes the translation. TransformVertices walks the buffer itself, while
' RunChunkedParallel hands four disjoint ranges to ProcessChunk. Both map positions with the model
' matrix and normals with the rotation matrix. TryApplyFilter sets an engine filter only when an
' instance's named attribute matches a resource string.
Imports Belritro.simplebim.Developer.Core.Math.Double
Namespace CubeImport
Partial Friend Class ClassificationWriter
    ''' <summary>
    ''' instanceTransformation must already hold at least 16 elements. Its values are taken after
    ''' Normalize, so they are not the raw engine values.
    ''' </summary>
    Private Shared Sub GetInstanceTransformation(ByVal CADId As Int64, ByVal instance As Int64, ByRef instanceTransformation As [Double](), ByRef modelMat As Belritro.simplebim.Developer.Core.Math.Double.Matrix4, ByRef inverseMatrix As Belritro.simplebim.Developer.Core.Math.Double.Matrix4)
        Dim t0, t1, t2, t3, t4, t5, t6, t7, t8, t9, t10, t11, t12, t13, t14, t15 As Double
        Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.getInstanceDerivedTransformationMatrix(CADId, instance, _
            t0, t1, t2, t3, _
            t4, t5, t6, t7, _
            t8, t9, t10, t11, _
            t12, t13, t14, t15)
        Dim instanceMatrix As Belritro.simplebim.Developer.Core.Math.Double.Matrix4 = New Belritro.simplebim.Developer.Core.Math.Double.Matrix4(t0, t1, t2, t3, t4, t5, t6, t7, t8, t9, t10, t11, t12, t13, t14, t15)
        instanceMatrix.Normalize()
        instanceTransformation(0) = instanceMatrix.Get(0)
        instanceTransformation(1) = instanceMatrix.Get(1)
        instanceTransformation(2) = instanceMatrix.Get(2)
        instanceTransformation(3) = instanceMatrix.Get(3)
        instanceTransformation(4) = instanceMatrix.Get(4)
        instanceTransformation(5) = instanceMatrix.Get(5)
        instanceTransformation(6) = instanceMatrix.Get(6)
        instanceTransformation(7) = instanceMatrix.Get(7)
        instanceTransformation(8) = instanceMatrix.Get(8)
        instanceTransformation(9) = instanceMatrix.Get(9)
        instanceTransformation(10) = instanceMatrix.Get(10)
        instanceTransformation(11) = instanceMatrix.Get(11)
        instanceTransformation(12) = instanceMatrix.Get(12)
        instanceTransformation(13) = instanceMatrix.Get(13)
        instanceTransformation(14) = instanceMatrix.Get(14)
        instanceTransformation(15) = instanceMatrix.Get(15)
        ' Translation sits in the last row, matching the row-vector products used below. With
        ' t12..t14 = (5, 0, 2), the point (5, 0, 2) maps to the origin.
        modelMat = New Belritro.simplebim.Developer.Core.Math.Double.Matrix4(1, 0, 0, 0, _
                                                                     0, 1, 0, 0, _
                                                                     0, 0, 1, 0, _
                                                                     -t12, -t13, -t14, 1)

        ' Only the upper-left 3x3 block is kept, so this matrix can turn normals without moving
        ' them.
        inverseMatrix = New Belritro.simplebim.Developer.Core.Math.Double.Matrix4(t0, t1, t2, 0, _
                                                         t4, t5, t6, 0, _
                                                         t8, t9, t10, 0, _
                                                         0, 0, 0, 1)
        inverseMatrix.Normalize()
        ' For a pure rotation, the transpose is also the inverse.
        inverseMatrix = TransposeMatrix(inverseMatrix)
        ' Translation and rotation are combined so each vertex needs one product. Swapping the
        ' operands changes which step is applied first.
        modelMat = inverseMatrix * modelMat
    End Sub

    ''' <summary>
    ''' Transposes only the 3x3 block and sets the translation entries to zero; element 15 is kept.
    ''' For example, slot 1 (row 0, column 1) receives slot 4.
    ''' </summary>
    Private Shared Function TransposeMatrix(ByVal inverseMatrix As Belritro.simplebim.Developer.Core.Math.Double.Matrix4) As Belritro.simplebim.Developer.Core.Math.Double.Matrix4
        Dim instanceTransposed As Belritro.simplebim.Developer.Core.Math.Double.Matrix4
        instanceTransposed = New Belritro.simplebim.Developer.Core.Math.Double.Matrix4
        instanceTransposed.Get(0) = inverseMatrix.Get(0)
        instanceTransposed.Get(1) = inverseMatrix.Get(4)
        instanceTransposed.Get(2) = inverseMatrix.Get(8)
        instanceTransposed.Get(3) = 0
        instanceTransposed.Get(4) = inverseMatrix.Get(1)
        instanceTransposed.Get(5) = inverseMatrix.Get(5)
        instanceTransposed.Get(6) = inverseMatrix.Get(9)
        instanceTransposed.Get(7) = 0
        instanceTransposed.Get(8) = inverseMatrix.Get(2)
        instanceTransposed.Get(9) = inverseMatrix.Get(6)
        instanceTransposed.Get(10) = inverseMatrix.Get(10)
        instanceTransposed.Get(11) = 0
        instanceTransposed.Get(12) = 0
        instanceTransposed.Get(13) = 0
        instanceTransposed.Get(14) = 0
        instanceTransposed.Get(15) = inverseMatrix.Get(15)
        Return instanceTransposed
    End Function

    Private Shared Function RunChunkedParallel(ByVal CADId As Int64, ByVal modelMat As Belritro.simplebim.Developer.Core.Math.Matrix4, ByVal inverseMatrix As Belritro.simplebim.Developer.Core.Math.Matrix4, ByVal applyNormals As Boolean, ByVal nrOfVerticesAndNormalsPerVertex As Integer, ByVal vertices As Single(), ByRef _indices As Integer()) As Boolean
        '4 threads
        Dim partioningSize As Integer = 0
        Dim lastPartitionSize As Integer = 0
        Dim numberOfThreads As Integer = 4
        Dim nrOfVertices As Integer = CInt(CADId * nrOfVerticesAndNormalsPerVertex)
        ' CInt rounds half to even. With 14 vertices, 14 / 4 = 3.5 becomes 4, giving the ranges
        ' 0-4, 4-8, 8-12 and 12-14.
        partioningSize = CInt(nrOfVertices / numberOfThreads)
        lastPartitionSize = nrOfVertices - ((numberOfThreads - 1) * partioningSize)
        Dim tasks As Task() = New Task(numberOfThreads - 1) {}

        For i As Integer = 0 To tasks.Length - 1
            Dim bb As ChunkRange

            If i = tasks.Length - 1 Then
                ' The last range always ends at nrOfVertices, so any rounding remainder or
                ' shortfall lands in this chunk.
                bb = New ChunkRange(i * partioningSize, nrOfVertices, applyNormals)
            Else
                bb = New ChunkRange(i * partioningSize, (i + 1) * partioningSize, applyNormals)
            End If

            ' bb is declared inside the loop, so each lambda captures its own range, not the last
            ' one assigned.
            tasks(i) = Task.Factory.StartNew(Sub(state) ProcessChunk(bb, modelMat, vertices, inverseMatrix), bb)

        Next i
        ' Blocks until every chunk is done, so the buffer is complete on return. A fault in any
        ' task is rethrown here as an AggregateException.
        Task.WaitAll(tasks)


        Return True


    End Function

    ''' <summary>
    ''' Each record starts with x, y, z, followed by a normal when applyNormals is set. It returns
    ''' False at the first non-finite value, and records before it stay transformed.
    ''' </summary>
    Private Shared Function TransformVertices(ByVal CADId As Int64, ByVal modelMat As Belritro.simplebim.Developer.Core.Math.Double.Matrix4, ByVal inverseMatrix As Belritro.simplebim.Developer.Core.Math.Double.Matrix4, ByVal applyNormals As Boolean, ByVal nrOfVerticesAndNormalsPerVertex As Integer, ByRef vertices As [Double](), ByRef _indices As Integer()) As Boolean
        Dim i As Integer = 0
        ' With stride 6 and a CADId of 2, the bound is 11, so records start at i = 0 and i = 6.
        Do While i < CADId * nrOfVerticesAndNormalsPerVertex - 1

            Dim vertex As Vector3 = New Vector3(vertices(i), vertices(i + 1), vertices(i + 2))

            Dim buffer As Vector3 = vertex * modelMat


            ' Only the original x value is tested, before it is overwritten.
            If [Double].IsInfinity(vertices(i)) Then Return False
            If [Double].IsNaN(vertices(i)) Then Return False

            ' CSng rounds each result to single precision before it is stored.
            vertices(i) = CSng(buffer.mX)
            vertices(i + 1) = CSng(buffer.mY)
            vertices(i + 2) = CSng(buffer.mZ)

            If applyNormals Then
                Dim v3Normal As New Vector3(vertices(i + 3), vertices(i + 4), vertices(i + 5))
                ' The rotation-only matrix is used here, so the translation never shifts a normal.
                Dim buffer_rot As Vector3 = v3Normal * inverseMatrix

                If [Double].IsInfinity((vertices(i + 3))) OrElse [Double].IsNaN((vertices(i + 3))) Then Return False

                vertices(i + 3) = CSng(buffer_rot.mX)
                vertices(i + 4) = CSng(buffer_rot.mY)
                vertices(i + 5) = CSng(buffer_rot.mZ)
            End If

            ' Moves to the next record; a stride below 6 with applyNormals would overlap records.
            i += nrOfVerticesAndNormalsPerVertex
        Loop

        Return True

    End Function

    ''' <summary>
    ''' Returns False without touching the engine when the attribute is empty or does not match.
    ''' </summary>
    Private Shared Function TryApplyFilter(ByVal CADId As Long, ByVal instance As Long, ByVal hasTexture As Boolean) As Boolean
        Dim instanceTypeName As String = String.Empty

        instanceTypeName = ReadNamedAttribute(instance, StringResources.StringResources.GetString(6226), hasTexture)
        If [String].IsNullOrEmpty(instanceTypeName) Then Return False

        ' The value goes through GetComparableName before comparing, instead of being compared
        ' raw.
        If GetComparableName(instanceTypeName) <> StringResources.StringResources.GetString(6266) Then Return False

        Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.setFilter(CADId, 1, 1)

        Return True
    End Function

End Class
End Namespace
