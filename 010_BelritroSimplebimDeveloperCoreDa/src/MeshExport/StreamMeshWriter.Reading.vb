Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshExport
Partial Friend NotInheritable Class StreamMeshWriter : Inherits pInBCjeHVRaDP9KA7YS.drZhRiePTx5pySYfx9X
    Friend Overrides Function KWmbEqo1xR() As Triangle3DCollection
        Dim Data As New Triangle3DCollection(ljAbVK1VFl)
        ' Only the position streams are used here; the normal streams are left as they are.
        EAuADSucSYMi8awsZUO6(OEbuNZ64M2, 0L)
        EAuADSucSYMi8awsZUO6(eIJuMbeBBv, 0L)
        ' With a count of 0 the loop does not run and an empty collection is returned.
        For i As Integer = 1 To ljAbVK1VFl()
            ' Each call takes the next index from the stream, so exactly three are used per
            ' triangle, in corner order. Records are 24 bytes apart, so index 5 starts at byte
            ' 120.
            Dim Offset As Integer = g38YcJb2Ci(OEbuNZ64M2, h92ueLExpX) * 24
            gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, Offset, IO.SeekOrigin.Begin)
            Dim v1 As Vertex3D = New Vertex3D(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv))
            Offset = g38YcJb2Ci(OEbuNZ64M2, h92ueLExpX) * 24
            gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, Offset, IO.SeekOrigin.Begin)
            Dim v2 As Vertex3D = New Vertex3D(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv))
            Offset = g38YcJb2Ci(OEbuNZ64M2, h92ueLExpX) * 24
            gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, Offset, IO.SeekOrigin.Begin)
            Dim v3 As Vertex3D = New Vertex3D(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv))
            Dim Triangle As New Triangle3D(v1, v2, v3)
            PD0yIduco2cNwI1g9yFL(Data, Triangle)
        Next
        Return Data
    End Function

    Friend Overrides Function wZabC4teGj() As Triangle3DWithNormalsCollection
        Dim Data As New Triangle3DWithNormalsCollection(ljAbVK1VFl)
        EAuADSucSYMi8awsZUO6(OEbuNZ64M2, 0L)
        EAuADSucSYMi8awsZUO6(qROuiLE5k5, 0L)
        EAuADSucSYMi8awsZUO6(eIJuMbeBBv, 0L)
        EAuADSucSYMi8awsZUO6(DuVugJhqyb, 0L)
        For i As Integer = 1 To ljAbVK1VFl()
            Dim Offset As Integer = g38YcJb2Ci(OEbuNZ64M2, h92ueLExpX) * 24
            gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, Offset, IO.SeekOrigin.Begin)
            ' Normals have their own index stream, so a corner's normal record can differ from its
            ' position record.
            Dim NormalOffset As Integer = g38YcJb2Ci(qROuiLE5k5, lyTucjeYcC) * 24
            gD9hqWuc7SO1X9R9FY1j(DuVugJhqyb, NormalOffset, IO.SeekOrigin.Begin)
            Dim v1 As Vertex3DWithNormal = New Vertex3DWithNormal(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb))
            Offset = g38YcJb2Ci(OEbuNZ64M2, h92ueLExpX) * 24
            gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, Offset, IO.SeekOrigin.Begin)
            NormalOffset = g38YcJb2Ci(qROuiLE5k5, lyTucjeYcC) * 24
            gD9hqWuc7SO1X9R9FY1j(DuVugJhqyb, NormalOffset, IO.SeekOrigin.Begin)
            Dim v2 As Vertex3DWithNormal = New Vertex3DWithNormal(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb))
            Offset = g38YcJb2Ci(OEbuNZ64M2, h92ueLExpX) * 24
            gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, Offset, IO.SeekOrigin.Begin)
            NormalOffset = g38YcJb2Ci(qROuiLE5k5, lyTucjeYcC) * 24
            gD9hqWuc7SO1X9R9FY1j(DuVugJhqyb, NormalOffset, IO.SeekOrigin.Begin)
            Dim v3 As Vertex3DWithNormal = New Vertex3DWithNormal(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb))
            Dim Triangle As New Triangle3DWithNormals(v1, v2, v3)
            FWragjucEOr4lipIO9Yg(Data, Triangle)
        Next
        Return Data
    End Function

    Friend Sub NWaYsltXA4(ByRef vertexCount As Integer, coordinates As Double(), indices As Integer())
        qjIYtGL7Xp(vertexCount, coordinates, indices)
    End Sub

    Friend Sub rE5YaEuIfQ(ByRef vertexCount As Integer, coordinates As Double(), indices As Integer())
        FillInterleavedIndexedVertices(vertexCount, coordinates, indices)
    End Sub

    Friend Sub sW2Y2Hfm57(ByRef vertexCount As Integer, positions As Double(), normals As Double(), indices As Integer())
        FillIndexedVerticesWithNormals(vertexCount, positions, normals, indices)
    End Sub

    Friend Sub KhjY5GLiFh(ByRef vertexCount As Integer, ByRef triangleCount As Integer, positions As Double(), normals As Double(), indices As Integer())
        ' The triangle count is set before the fill, which reads the index streams from the start
        ' itself.
        triangleCount = ljAbVK1VFl()
        sW2Y2Hfm57(vertexCount, positions, normals, indices)
    End Sub

    Friend Sub fuLY7j2XND(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer())
        maSulqyQPk(vertexCount, coordinates, indices)
        auxiliaryCount = qHpb2751uD()
    End Sub

    Friend Sub UE2YYTCsFB(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer())
        sRFuT67g74(vertexCount, coordinates, indices)
        auxiliaryCount = qHpb2751uD()
    End Sub

    Friend Sub YA6YutM0M8(ByRef vertexCount As Integer, ByRef triangleCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer(), extraIndices As Integer())
        dlBuH0mijg(vertexCount, coordinates, indices, extraIndices)
        auxiliaryCount = qHpb2751uD()
        triangleCount = ljAbVK1VFl()
    End Sub

    Friend Sub Li2YORksFK(ByRef vertexCount As Integer, ByRef triangleCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer(), extraIndices As Integer())
        lkDYLQTPCv(vertexCount, coordinates, indices, extraIndices)
        auxiliaryCount = qHpb2751uD()
        triangleCount = ljAbVK1VFl()
    End Sub

    Friend Sub TZeYnud1D0(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer(), extraIndices As Integer())
        ' The triangle count is filled in but discarded; only the vertex and auxiliary counts
        ' reach the caller.
        Dim IgnoredTriangleCount As Integer = 0
        Li2YORksFK(vertexCount, IgnoredTriangleCount, auxiliaryCount, coordinates, indices, extraIndices)
    End Sub

    Friend Sub xhOYjPjSqQ(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer(), extraIndices As Integer())
        Dim IgnoredTriangleCount As Integer = 0
        YA6YutM0M8(vertexCount, IgnoredTriangleCount, auxiliaryCount, coordinates, indices, extraIndices)
    End Sub

    Friend Sub j2HY9G7JLc(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, positions As Double(), normals As Double(), indices As Integer(), extraIndices As Integer())
        V10uBIgMpY(vertexCount, positions, normals, indices, extraIndices)
        auxiliaryCount = qHpb2751uD()
    End Sub

    Private Sub FillIndexedVerticesWithNormals(ByRef vertexCount As Integer, positions As Double(), normals As Double(), indices As Integer())
        ' All four streams are set to 0 first, so each call walks the triangles from the start,
        ' whatever earlier calls consumed.
        EAuADSucSYMi8awsZUO6(OEbuNZ64M2, 0L)
        EAuADSucSYMi8awsZUO6(qROuiLE5k5, 0L)
        EAuADSucSYMi8awsZUO6(eIJuMbeBBv, 0L)
        EAuADSucSYMi8awsZUO6(DuVugJhqyb, 0L)
        ' Repeated vertices are found through the equality of Vertex3DWithNormal as a dictionary
        ' key, so a position reached with two different normals can be stored twice.
        Dim VertexIndex As New Dictionary(Of Vertex3DWithNormal, Integer)
        Dim NextIndex As Integer = 0
        ' There are three corners per triangle, each taking one slot in indices, so indices must
        ' hold at least triangle count * 3 entries. With zero triangles the loop does not run and
        ' vertexCount is 0.
        For i As Integer = 0 To ljAbVK1VFl() * 3 - 1
            Dim Offset As Integer = g38YcJb2Ci(OEbuNZ64M2, h92ueLExpX) * 24
            gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, Offset, IO.SeekOrigin.Begin)
            Dim NormalOffset As Integer = g38YcJb2Ci(qROuiLE5k5, lyTucjeYcC) * 24
            gD9hqWuc7SO1X9R9FY1j(DuVugJhqyb, NormalOffset, IO.SeekOrigin.Begin)
            ' Visual Basic evaluates arguments left to right, so three values come from the
            ' position stream and then three from the normal stream. Reordering these arguments
            ' would mix the two records.
            Dim Vertex As Vertex3DWithNormal = New Vertex3DWithNormal(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb))
            Dim ExistingIndex As Integer = 0
            If VertexIndex.TryGetValue(Vertex, ExistingIndex) Then
                indices(i) = ExistingIndex
            Else
                ' Distinct vertices are packed in first-seen order, three values each. For
                ' example, the third new vertex (NextIndex 2) fills positions(6..8) and
                ' normals(6..8). Both arrays need room for vertexCount * 3 values.
                Dim BaseIndex As Integer = NextIndex * 3
                positions(BaseIndex) = Vertex.X
                positions(BaseIndex + 1) = Vertex.Y
                positions(BaseIndex + 2) = Vertex.Z
                normals(BaseIndex) = Vertex.Xn
                normals(BaseIndex + 1) = Vertex.Yn
                normals(BaseIndex + 2) = Vertex.Zn
                indices(i) = NextIndex
                VertexIndex.Add(Vertex, NextIndex)
                NextIndex += 1
            End If
        Next
        ' This equals NextIndex, because every new vertex is added exactly once.
        vertexCount = E8qkeGucTl7IY7qXc5yC(VertexIndex)
    End Sub

    Private Sub FillInterleavedIndexedVertices(ByRef vertexCount As Integer, coordinates As Double(), indices As Integer())
        EAuADSucSYMi8awsZUO6(OEbuNZ64M2, 0L)
        EAuADSucSYMi8awsZUO6(qROuiLE5k5, 0L)
        EAuADSucSYMi8awsZUO6(eIJuMbeBBv, 0L)
        EAuADSucSYMi8awsZUO6(DuVugJhqyb, 0L)
        Dim VertexIndex As New Dictionary(Of Vertex3DWithNormal, Integer)
        Dim NextIndex As Integer = 0
        For i As Integer = 0 To ljAbVK1VFl() * 3 - 1
            Dim Offset As Integer = g38YcJb2Ci(OEbuNZ64M2, h92ueLExpX) * 24
            gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, Offset, IO.SeekOrigin.Begin)
            Dim NormalOffset As Integer = g38YcJb2Ci(qROuiLE5k5, lyTucjeYcC) * 24
            gD9hqWuc7SO1X9R9FY1j(DuVugJhqyb, NormalOffset, IO.SeekOrigin.Begin)
            Dim Vertex As Vertex3DWithNormal = New Vertex3DWithNormal(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb))
            Dim ExistingIndex As Integer = 0
            If VertexIndex.TryGetValue(Vertex, ExistingIndex) Then
                indices(i) = ExistingIndex
            Else
                ' Interleaved layout: six values per vertex, position then normal. For example,
                ' NextIndex 2 fills coordinates(12..17). The array needs vertexCount * 6 values.
                Dim BaseIndex As Integer = NextIndex * 6
                coordinates(BaseIndex) = Vertex.X
                coordinates(BaseIndex + 1) = Vertex.Y
                coordinates(BaseIndex + 2) = Vertex.Z
                coordinates(BaseIndex + 3) = Vertex.Xn
                coordinates(BaseIndex + 4) = Vertex.Yn
                coordinates(BaseIndex + 5) = Vertex.Zn
                indices(i) = NextIndex
                VertexIndex.Add(Vertex, NextIndex)
                NextIndex += 1
            End If
        Next
        vertexCount = E8qkeGucTl7IY7qXc5yC(VertexIndex)
    End Sub
End Class
End Namespace
