Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
''' <summary>
''' Holds a mesh as byte streams: positions and normals as 24-byte entries of three doubles, plus
''' face and per-corner index streams whose bytes per index are kept in separate width fields.
''' </summary>
Partial Friend NotInheritable Class StreamMeshWriter
    Inherits pInBCjeHVRaDP9KA7YS.drZhRiePTx5pySYfx9X

#Region "Vertex Indexes and Normals"

    ''' <summary>
    ''' Merges corners whose position and normal both match into one entry. The coordinates array
    ''' must hold six doubles per unique entry, and indices needs one slot per corner.
    ''' </summary>
    Private Sub BuildUniqueVerticesWithNormals(ByRef uniqueCount As Integer, coordinates() As Double, indices() As Integer)

        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim nextIndex As Integer
        Dim coordinateIndex As Integer
        Dim vertex As Vertex3DWithNormal
        Dim uniqueVertices As Dictionary(Of Vertex3DWithNormal, Integer)

        EAuADSucSYMi8awsZUO6(sCouEQjyUh, 0L)
        EAuADSucSYMi8awsZUO6(cM6uPSwJbM, 0L)
        EAuADSucSYMi8awsZUO6(eIJuMbeBBv, 0L)
        EAuADSucSYMi8awsZUO6(DuVugJhqyb, 0L)

        uniqueVertices = New Dictionary(Of Vertex3DWithNormal, Integer)

        ' Both corner streams are read once per iteration, even on the negative path, so vertex
        ' and normal indexes stay paired by corner.
        For i As Integer = 0 To qHpb2751uD() - 1
            ' Multiplying the index by 24 gives the byte offset of a three-double entry, so index
            ' 5 starts at byte 120.
            vertexOffset = g38YcJb2Ci(DirectCast(sCouEQjyUh, ContiguousMemoryStream), h92ueLExpX) * 24
            normalOffset = g38YcJb2Ci(DirectCast(cM6uPSwJbM, ContiguousMemoryStream), lyTucjeYcC) * 24

            If vertexOffset >= 0 Then
                gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, vertexOffset, SeekOrigin.Begin)
                gD9hqWuc7SO1X9R9FY1j(DuVugJhqyb, normalOffset, SeekOrigin.Begin)

                vertex = New Vertex3DWithNormal(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb), X4UpPBucK2OEquwH5KB5(DuVugJhqyb))

                Dim existingIndex As Integer = 0
                If uniqueVertices.TryGetValue(vertex, existingIndex) Then
                    indices(i) = existingIndex
                Else
                    ' Each entry takes six doubles, position first and then normal, so unique
                    ' index 2 fills slots 12 to 17.
                    coordinateIndex = nextIndex * 6
                    coordinates(coordinateIndex) = vertex.X
                    coordinates(coordinateIndex + 1) = vertex.Y
                    coordinates(coordinateIndex + 2) = vertex.Z
                    coordinates(coordinateIndex + 3) = vertex.Xn
                    coordinates(coordinateIndex + 4) = vertex.Yn
                    coordinates(coordinateIndex + 5) = vertex.Zn

                    ' New indexes are handed out in first-seen order from 0, so each one always
                    ' matches its entry's position in coordinates.
                    indices(i) = nextIndex
                    uniqueVertices.Add(vertex, nextIndex)
                    nextIndex += 1
                End If
            Else
                ' A negative index passes through unchanged: -1 becomes -24 above and divides back
                ' to -1 here.
                indices(i) = CInt(vertexOffset / 24)
            End If
        Next

        uniqueCount = E8qkeGucTl7IY7qXc5yC(uniqueVertices)

    End Sub

    ''' <summary>
    ''' Works like the normal-aware version but is keyed on position alone, with three doubles per
    ''' unique entry. Corners that differ only in their normal share one index.
    ''' </summary>
    Private Sub BuildUniqueVertices(ByRef uniqueCount As Integer, coordinates() As Double, indices() As Integer)

        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim nextIndex As Integer
        Dim coordinateIndex As Integer
        Dim vertex As Vertex3D
        Dim uniqueVertices As Dictionary(Of Vertex3D, Integer)

        EAuADSucSYMi8awsZUO6(sCouEQjyUh, 0L)
        EAuADSucSYMi8awsZUO6(cM6uPSwJbM, 0L)
        EAuADSucSYMi8awsZUO6(eIJuMbeBBv, 0L)
        EAuADSucSYMi8awsZUO6(DuVugJhqyb, 0L)

        uniqueVertices = New Dictionary(Of Vertex3D, Integer)

        For i As Integer = 0 To qHpb2751uD() - 1
            vertexOffset = g38YcJb2Ci(DirectCast(sCouEQjyUh, ContiguousMemoryStream), h92ueLExpX) * 24
            normalOffset = g38YcJb2Ci(DirectCast(cM6uPSwJbM, ContiguousMemoryStream), lyTucjeYcC) * 24

            If vertexOffset >= 0 Then
                gD9hqWuc7SO1X9R9FY1j(eIJuMbeBBv, vertexOffset, SeekOrigin.Begin)
                gD9hqWuc7SO1X9R9FY1j(DuVugJhqyb, normalOffset, SeekOrigin.Begin)

                vertex = New Vertex3D(X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv), X4UpPBucK2OEquwH5KB5(eIJuMbeBBv))

                Dim existingIndex As Integer = 0
                If Not uniqueVertices.TryGetValue(vertex, existingIndex) Then
                    coordinateIndex = nextIndex * 3
                    coordinates(coordinateIndex) = vertex.X
                    coordinates(coordinateIndex + 1) = vertex.Y
                    coordinates(coordinateIndex + 2) = vertex.Z

                    indices(i) = nextIndex
                    uniqueVertices.Add(vertex, nextIndex)
                    nextIndex += 1
                Else
                    indices(i) = existingIndex
                End If
            Else
                indices(i) = CInt(vertexOffset / 24)
            End If
        Next

        uniqueCount = FYVipducb4kAr0fH6OR3(uniqueVertices)

    End Sub

#End Region

#Region "Streams"

    Private Sub CreateCoordinateStreams(vertexCount As Integer, normalCount As Integer)

        Dim vertexBytes As Integer = vertexCount * 24
        eIJuMbeBBv = New ContiguousMemoryStream()

        If normalCount > 0 Then
            Dim normalBytes As Integer = normalCount * 24
            DuVugJhqyb = New ContiguousMemoryStream()
        Else
            ' Without normals this stream is Nothing rather than an empty stream.
            DuVugJhqyb = Nothing
        End If

    End Sub

    Private Sub CreateFaceIndexStreams(faceCount As Integer, vertexCount As Integer, normalCount As Integer)

        ' The width is recomputed from the count before the stream is sized. Each triangle has
        ' three indexes, so 100 faces at 2 bytes per index take 600 bytes.
        h92ueLExpX = CZCYE3j8Qm(vertexCount, h92ueLExpX)
        Dim vertexIndexBytes As Integer = faceCount * 3 * h92ueLExpX
        OEbuNZ64M2 = New ContiguousMemoryStream(vertexIndexBytes)

        If normalCount > 0 Then
            lyTucjeYcC = CZCYE3j8Qm(normalCount, lyTucjeYcC)
            Dim normalIndexBytes As Integer = faceCount * 3 * lyTucjeYcC
            qROuiLE5k5 = New ContiguousMemoryStream(normalIndexBytes)
        End If

    End Sub

    Private Sub CreateCornerIndexStreams(cornerCount As Integer, vertexCount As Integer, normalCount As Integer)

        h92ueLExpX = CZCYE3j8Qm(vertexCount, h92ueLExpX)
        aIOu8fk8e9 = h92ueLExpX
        Dim vertexIndexBytes As Integer = cornerCount * h92ueLExpX
        sCouEQjyUh = New ContiguousMemoryStream()

        If normalCount > 0 Then
            ' This sets the same normal width field as the face streams do, so whichever method
            ' runs last decides the width that gets saved.
            lyTucjeYcC = CZCYE3j8Qm(normalCount, lyTucjeYcC)
            Dim normalIndexBytes As Integer = cornerCount * lyTucjeYcC
            cM6uPSwJbM = New ContiguousMemoryStream(normalIndexBytes)
        End If

    End Sub

#End Region

    Friend Function bruu68GcO6() As Boolean
        Return p4burdKNC9
    End Function

#Region "Save Mesh"

    ''' <summary>
    ''' The field order here is the file layout and must match the reader. Each stream is preceded
    ''' by its byte length, which must fit in an Int32 or CInt throws.
    ''' </summary>
    Friend Sub TQSuAvLNyE(writer As StreamSectionWriter)

        yVXs1GujABbdEhSPP4Sn(writer, ncxboUpYJ6())

        ' The flag written next tells the reader whether normal widths and normal streams follow.
        If i9HbTD4L48() Then
            N7Dir1ujVO7xoSYsnk9s(writer, True)
            QDRnLqujdcMXSAFM5hCN(writer, h92ueLExpX)
            QDRnLqujdcMXSAFM5hCN(writer, lyTucjeYcC)

            yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(eIJuMbeBBv)))
            PftDj8ujGiQITaYH9g3b(writer, eIJuMbeBBv)
            yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(DuVugJhqyb)))
            PftDj8ujGiQITaYH9g3b(writer, DuVugJhqyb)

            yVXs1GujABbdEhSPP4Sn(writer, ljAbVK1VFl())
            yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(OEbuNZ64M2)))
            PftDj8ujGiQITaYH9g3b(writer, OEbuNZ64M2)
            yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(qROuiLE5k5)))
            PftDj8ujGiQITaYH9g3b(writer, qROuiLE5k5)

            ' Add Faces and Vertices
            If sCouEQjyUh Is Nothing OrElse FCajiKujkQ5wiTtggo0y(sCouEQjyUh) = 0 Then
                ' Writing -1 in place of the corner count marks that no corner section follows.
                yVXs1GujABbdEhSPP4Sn(writer, -1)
            Else
                yVXs1GujABbdEhSPP4Sn(writer, qHpb2751uD())
                yVXs1GujABbdEhSPP4Sn(writer, fqWu0Daolw())
                yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(sCouEQjyUh)))
                PftDj8ujGiQITaYH9g3b(writer, sCouEQjyUh)
                yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(cM6uPSwJbM)))
                PftDj8ujGiQITaYH9g3b(writer, cM6uPSwJbM)
            End If
        Else
            N7Dir1ujVO7xoSYsnk9s(writer, False)
            QDRnLqujdcMXSAFM5hCN(writer, h92ueLExpX)

            yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(eIJuMbeBBv)))
            PftDj8ujGiQITaYH9g3b(writer, eIJuMbeBBv)

            yVXs1GujABbdEhSPP4Sn(writer, ljAbVK1VFl())
            yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(OEbuNZ64M2)))
            PftDj8ujGiQITaYH9g3b(writer, OEbuNZ64M2)

            If sCouEQjyUh Is Nothing OrElse FCajiKujkQ5wiTtggo0y(sCouEQjyUh) = 0 Then
                yVXs1GujABbdEhSPP4Sn(writer, -1)
            Else
                yVXs1GujABbdEhSPP4Sn(writer, qHpb2751uD())
                yVXs1GujABbdEhSPP4Sn(writer, fqWu0Daolw())
                yVXs1GujABbdEhSPP4Sn(writer, CInt(FCajiKujkQ5wiTtggo0y(sCouEQjyUh)))
                PftDj8ujGiQITaYH9g3b(writer, sCouEQjyUh)
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
