Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Cube
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
Partial Friend NotInheritable Class FaceGroupMeshWriter
    Inherits BoundingBoxGeometry.DZu3sCjJpRxMNSpien3
    Private ncCR38amg As Object

    Private Sub bjb(ByRef uniqueVertexCount As Integer, ByVal vertices As Double(), ByVal indices As Integer())
        Dim index, normalOffset As Integer
        Dim vertex As Vertex3D
        Dim uniqueIndex As Integer
        Dim lookup As Dictionary(Of Vertex3D, Integer)
        Dim vertexOffset, baseIndex As Integer

        If c37dTWjlBlLpZHqC5OY.I4lOXFjSJN0Jo1qOKSQ.R15jTH0H4(1352) Then Return

        bjk(dWcksMrek, 0L)
        bjk(prrDrPGC4, 0L)
        bjk(xD29ODrWm, 0L)
        bjk(qsPhsKdad, 0L)

        lookup = New Dictionary(Of Vertex3D, Integer)
        For index = 0 To JocwCPjvIMpGKR8gqMwa(Me) - 1
            vertexOffset = xvpa6ojvyyebLKweXo2K(Me, dWcksMrek, biy) * 24
            normalOffset = xvpa6ojvyyebLKweXo2K(Me, prrDrPGC4, QnBYktWUC) * 24
            If vertexOffset >= 0 Then
                AYV4j8jvsBwJERCmOklV(xD29ODrWm, vertexOffset, SeekOrigin.Begin)
                AYV4j8jvsBwJERCmOklV(qsPhsKdad, normalOffset, SeekOrigin.Begin)

                vertex = New Vertex3D(
                        HSSExRjvCWCsX3IulqTc(xD29ODrWm),
                        HSSExRjvCWCsX3IulqTc(xD29ODrWm),
                        HSSExRjvCWCsX3IulqTc(xD29ODrWm))

                Dim existingIndex As Integer = 0
                If lookup.TryGetValue(vertex, existingIndex) Then
                    indices(index) = existingIndex
                Else
                    baseIndex = uniqueIndex * 3
                    vertices(baseIndex) = vertex.X
                    vertices(baseIndex + 1) = vertex.Y
                    vertices(baseIndex + 2) = vertex.Z
                    indices(index) = uniqueIndex

                    lookup.Add(vertex, uniqueIndex)
                    uniqueIndex += 1
                End If
            Else
                indices(index) = CInt(Fix(E9Q9Vfjvle5tDXGmW87B(vertexOffset / 24.0)))
            End If
        Next

        uniqueVertexCount = lGDx7UjuuQV7OkM5QGgk(lookup)
    End Sub

    Private Sub nh8gZtKg7(ByVal vertexCount As Integer, ByVal normalCount As Integer)
        Dim normalBytes As Integer
        Dim vertexBytes As Integer = vertexCount * 24

        xD29ODrWm = New ContiguousMemoryStream()

        If normalCount > 0 Then
            normalBytes = normalCount * 24
            qsPhsKdad = New ContiguousMemoryStream()
        Else
            qsPhsKdad = Nothing
        End If
    End Sub

    Private Sub hA6vfsanL(ByVal triangleCount As Integer, ByVal vertexCount As Integer, ByVal normalCount As Integer)
        Dim normalIndexBytes, vertexIndexBytes As Integer

        biy = oGeMpsjvQEc23nEuDf28(Me, vertexCount)
        vertexIndexBytes = triangleCount * 3 * biy
        YS8xEyCmS = New ContiguousMemoryStream(vertexIndexBytes)

        If normalCount > 0 Then
            QnBYktWUC = oGeMpsjvQEc23nEuDf28(Me, normalCount)
            normalIndexBytes = triangleCount * 3 * QnBYktWUC
            UNTTqM0dF = New ContiguousMemoryStream(normalIndexBytes)
        End If
    End Sub

    Private Sub bjc(ByVal faceVertexCount As Integer, ByVal vertexCount As Integer, ByVal normalCount As Integer)
        Dim normalIndexBytes As Integer

        biy = oGeMpsjvQEc23nEuDf28(Me, vertexCount + 255)
        Dim vertexIndexBytes As Integer = faceVertexCount * biy
        dWcksMrek = New ContiguousMemoryStream()

        If normalCount > 0 Then
            QnBYktWUC = oGeMpsjvQEc23nEuDf28(Me, normalCount + 255)
            normalIndexBytes = faceVertexCount * QnBYktWUC
            prrDrPGC4 = New ContiguousMemoryStream(normalIndexBytes)
        End If
    End Sub

    Private Sub bjd(ByVal itemCount As Integer, ByVal maxIndex As Integer)
        biy = oGeMpsjvQEc23nEuDf28(Me, maxIndex)
        Dim indexBytes As Integer = itemCount * 2 * biy
        ncCR38amg = New ContiguousMemoryStream()
    End Sub

    Friend Sub bje(ByVal writer As StreamSectionWriter)
        If Not c37dTWjlBlLpZHqC5OY.I4lOXFjSJN0Jo1qOKSQ.R15jTH0H4(1356) Then Return

        ZphjbFjvxZMA9UarYWyk(writer, Oxiy38jv7N99uc6pvmAV(Me))

        If vSctYsjv5xA2PoToovVx(Me) Then
            evgxbbjvKxf4eKQruIGw(writer, True)

            vFotaajvAi22G9mefL0s(writer, biy)
            vFotaajvAi22G9mefL0s(writer, QnBYktWUC)

            ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(xD29ODrWm)))
            hZWWtkjvrqwpySwvWjx5(writer, xD29ODrWm)

            ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(qsPhsKdad)))
            hZWWtkjvrqwpySwvWjx5(writer, qsPhsKdad)

            ZphjbFjvxZMA9UarYWyk(writer, bjj(Me))

            ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(YS8xEyCmS)))
            hZWWtkjvrqwpySwvWjx5(writer, YS8xEyCmS)

            ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(UNTTqM0dF)))
            hZWWtkjvrqwpySwvWjx5(writer, UNTTqM0dF)

            If dWcksMrek IsNot Nothing AndAlso X2iN1YjvaJuoVtvTDr0A(dWcksMrek) <> 0L Then
                ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(dWcksMrek)))
                hZWWtkjvrqwpySwvWjx5(writer, dWcksMrek)

                ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(prrDrPGC4)))
                hZWWtkjvrqwpySwvWjx5(writer, prrDrPGC4)
            Else
                ZphjbFjvxZMA9UarYWyk(writer, -1)
            End If
        Else
            evgxbbjvKxf4eKQruIGw(writer, False)

            vFotaajvAi22G9mefL0s(writer, biy)

            ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(xD29ODrWm)))
            hZWWtkjvrqwpySwvWjx5(writer, xD29ODrWm)

            ZphjbFjvxZMA9UarYWyk(writer, bjj(Me))

            ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(YS8xEyCmS)))
            hZWWtkjvrqwpySwvWjx5(writer, YS8xEyCmS)

            If dWcksMrek IsNot Nothing AndAlso X2iN1YjvaJuoVtvTDr0A(dWcksMrek) <> 0L Then
                ZphjbFjvxZMA9UarYWyk(writer, CInt(X2iN1YjvaJuoVtvTDr0A(dWcksMrek)))
                hZWWtkjvrqwpySwvWjx5(writer, dWcksMrek)
            Else
                ZphjbFjvxZMA9UarYWyk(writer, -1)
            End If
        End If
    End Sub

    Friend Sub TY03TAicu(ByVal reader As StreamSectionReader, ByVal version As p3EV0IwRdmMq1NTcND)
        Dim faceVertexIndexBytes, faceNormalIndexBytes As Integer
        Dim convertVertices As Boolean
        Dim normalBytes, storedCount, triangleNormalIndexBytes, triangleVertexIndexBytes, bytesPerVertex, vertexCount, vertexBytes As Integer
        Dim hasNormals As Boolean

        If c37dTWjlBlLpZHqC5OY.I4lOXFjSJN0Jo1qOKSQ.R15jTH0H4(1360) Then Return

        If version = p3EV0IwRdmMq1NTcND.Version48 Then
            convertVertices = False
            bytesPerVertex = 24
        Else
            convertVertices = True
            bytesPerVertex = T3rUSmsGy
        End If

        hasNormals = bjl(reader)

        If hasNormals Then
            biy = CType(bjm(reader), Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch)
            QnBYktWUC = CType(bjm(reader), Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch)

            vertexBytes = TYCCELjvRkFQRXqV3t4l(reader)
            xD29ODrWm = jQZPbJjvOApQmOLJ0uBH(reader, vertexBytes)

            vertexCount = CInt(Fix(E9Q9Vfjvle5tDXGmW87B(vertexBytes / bytesPerVertex)))
            bjg(Me, vertexCount)

            normalBytes = TYCCELjvRkFQRXqV3t4l(reader)
            qsPhsKdad = jQZPbJjvOApQmOLJ0uBH(reader, normalBytes)

            storedCount = TYCCELjvRkFQRXqV3t4l(reader)
            rsIOwAjuS6tu8js4EMAi(Me, storedCount)

            triangleVertexIndexBytes = TYCCELjvRkFQRXqV3t4l(reader)
            YS8xEyCmS = jQZPbJjvOApQmOLJ0uBH(reader, triangleVertexIndexBytes)

            triangleNormalIndexBytes = TYCCELjvRkFQRXqV3t4l(reader)
            UNTTqM0dF = jQZPbJjvOApQmOLJ0uBH(reader, triangleNormalIndexBytes)

            If version = p3EV0IwRdmMq1NTcND.Version46 Or version = p3EV0IwRdmMq1NTcND.Version48 Then
                faceVertexIndexBytes = TYCCELjvRkFQRXqV3t4l(reader)

                If faceVertexIndexBytes = -1 Then
                    dWcksMrek = Nothing
                    prrDrPGC4 = Nothing
                ElseIf faceVertexIndexBytes = 0 Then
                    faceNormalIndexBytes = TYCCELjvRkFQRXqV3t4l(reader)
                    dWcksMrek = Nothing
                    prrDrPGC4 = Nothing
                Else
                    yYr5ShjvimVklgn0fXq6(Me, CInt(Fix(E9Q9Vfjvle5tDXGmW87B(faceVertexIndexBytes / biy))))
                    dWcksMrek = jQZPbJjvOApQmOLJ0uBH(reader, faceVertexIndexBytes)

                    faceNormalIndexBytes = TYCCELjvRkFQRXqV3t4l(reader)
                    prrDrPGC4 = jQZPbJjvOApQmOLJ0uBH(reader, faceNormalIndexBytes)
                End If
            End If
        Else
            biy = CType(bjm(reader), Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch)

            vertexBytes = TYCCELjvRkFQRXqV3t4l(reader)
            xD29ODrWm = jQZPbJjvOApQmOLJ0uBH(reader, vertexBytes)

            vertexCount = CInt(Fix(E9Q9Vfjvle5tDXGmW87B(vertexBytes / bytesPerVertex)))
            bjg(Me, vertexCount)

            storedCount = TYCCELjvRkFQRXqV3t4l(reader)
            rsIOwAjuS6tu8js4EMAi(Me, storedCount)

            triangleVertexIndexBytes = TYCCELjvRkFQRXqV3t4l(reader)
            YS8xEyCmS = jQZPbJjvOApQmOLJ0uBH(reader, triangleVertexIndexBytes)

            If version = p3EV0IwRdmMq1NTcND.Version46 Or version = p3EV0IwRdmMq1NTcND.Version48 Then
                faceVertexIndexBytes = TYCCELjvRkFQRXqV3t4l(reader)

                If faceVertexIndexBytes >= 1 Then
                    yYr5ShjvimVklgn0fXq6(Me, CInt(Fix(E9Q9Vfjvle5tDXGmW87B(faceVertexIndexBytes / biy))))
                    dWcksMrek = jQZPbJjvOApQmOLJ0uBH(reader, faceVertexIndexBytes)
                Else
                    dWcksMrek = Nothing
                End If
            End If
        End If

        If convertVertices Then
            xD29ODrWm = bjn(Me, xD29ODrWm)
            qsPhsKdad = rvG0GmjvwTUmNBMHR45A(Me, qsPhsKdad)
        End If
    End Sub

End Class
End Namespace
