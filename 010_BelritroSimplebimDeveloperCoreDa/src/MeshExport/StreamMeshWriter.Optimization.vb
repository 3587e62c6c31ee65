Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Cube

Imports System.IO

Namespace Global.MeshExport
	Partial Friend NotInheritable Class StreamMeshWriter
		Inherits pInBCjeHVRaDP9KA7YS.drZhRiePTx5pySYfx9X

		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Friend Sub WAouwCb7iH(ByVal sectionReader As StreamSectionReader, _
															 ByVal sectionTag As SectionType)
			Dim sizeOfVertices%
			Dim numberOfVertices%
			Dim sizeOfNormals%
			Dim numberOfElements%
			Dim sizeOfElements%
			Dim sizeOfNormalIndices%
			Dim sizeOfIndexData%
			Dim sizeOfIndexTree%
			Dim singlePrecision As Boolean
			Dim vertexStride%
			Dim numberOfIndexEntries%
			Dim indexOffset%

			If sectionTag = SectionType.GEOMETRY_CUBE_FLOAT OrElse _
			   sectionTag = SectionType.GEOMETRY_CUBE_FLOAT_COMPACT OrElse _
			   sectionTag = SectionType.GEOMETRY_CUBE_FLOAT_INDEXED Then
				singlePrecision = True
				vertexStride = 12
			Else
				singlePrecision = False
				vertexStride = 24
			End If

			If SXRQdkujQTa9Gs44AdaT(sectionReader) Then

				h92ueLExpX = CType(V5kCHRujUQfPMAtDx0OW(sectionReader), gwkIlke5mC9858t2pSX.WNy8q0eqncCRwPKknXP)
				lyTucjeYcC = CType(V5kCHRujUQfPMAtDx0OW(sectionReader), gwkIlke5mC9858t2pSX.WNy8q0eqncCRwPKknXP)

				sizeOfVertices = xxp4aHujJDN1LkhAHVBK(sectionReader)
				eIJuMbeBBv = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfVertices)
				numberOfVertices = sizeOfVertices / vertexStride
				mhNY6lBwb6(numberOfVertices)

				sizeOfNormals = xxp4aHujJDN1LkhAHVBK(sectionReader)
				DuVugJhqyb = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfNormals)

				numberOfElements = xxp4aHujJDN1LkhAHVBK(sectionReader)
				CTaY0h6xmM(numberOfElements)

				sizeOfElements = xxp4aHujJDN1LkhAHVBK(sectionReader)
				OEbuNZ64M2 = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfElements)

				sizeOfNormalIndices = xxp4aHujJDN1LkhAHVBK(sectionReader)
				qROuiLE5k5 = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfNormalIndices)

				If sectionTag <> SectionType.GEOMETRY_CUBE_FLOAT AndAlso _
				   sectionTag <> SectionType.GEOMETRY_CUBE_FLOAT_COMPACT Then

					If sectionTag = SectionType.GEOMETRY_CUBE_VERTEX_INDEX Then
						numberOfIndexEntries = xxp4aHujJDN1LkhAHVBK(sectionReader)
						indexOffset = xxp4aHujJDN1LkhAHVBK(sectionReader)
					End If

					sizeOfIndexData = xxp4aHujJDN1LkhAHVBK(sectionReader)

					If sizeOfIndexData = -1 Then
						p4burdKNC9 = False
						sCouEQjyUh = Nothing
						cM6uPSwJbM = Nothing
					ElseIf sizeOfIndexData = 0 Then
						sizeOfIndexTree = xxp4aHujJDN1LkhAHVBK(sectionReader)
						p4burdKNC9 = False
						sCouEQjyUh = Nothing
						cM6uPSwJbM = Nothing
					Else
						If sectionTag <> SectionType.GEOMETRY_CUBE_VERTEX_INDEX Then numberOfIndexEntries = sizeOfIndexData / h92ueLExpX
						F42YvovLyP(numberOfIndexEntries)
						oNQu4w4VTf = indexOffset
						sCouEQjyUh = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfIndexData)

						sizeOfIndexTree = xxp4aHujJDN1LkhAHVBK(sectionReader)
						cM6uPSwJbM = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfIndexTree)

						If sectionTag = SectionType.GEOMETRY_CUBE_NORMAL_INDEX Then BuildNormalIndexPaths()
					End If
				End If

			Else

				h92ueLExpX = CType(V5kCHRujUQfPMAtDx0OW(sectionReader), gwkIlke5mC9858t2pSX.WNy8q0eqncCRwPKknXP)

				sizeOfVertices = xxp4aHujJDN1LkhAHVBK(sectionReader)
				eIJuMbeBBv = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfVertices)
				numberOfVertices = sizeOfVertices / vertexStride
				mhNY6lBwb6(numberOfVertices)

				numberOfElements = xxp4aHujJDN1LkhAHVBK(sectionReader)
				CTaY0h6xmM(numberOfElements)

				sizeOfElements = xxp4aHujJDN1LkhAHVBK(sectionReader)
				OEbuNZ64M2 = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfElements)

				If sectionTag <> SectionType.GEOMETRY_CUBE_FLOAT AndAlso _
				   sectionTag <> SectionType.GEOMETRY_CUBE_FLOAT_COMPACT Then

					If sectionTag = SectionType.GEOMETRY_CUBE_VERTEX_INDEX Then
						numberOfIndexEntries = xxp4aHujJDN1LkhAHVBK(sectionReader)
						indexOffset = xxp4aHujJDN1LkhAHVBK(sectionReader)
					End If

					sizeOfIndexData = xxp4aHujJDN1LkhAHVBK(sectionReader)

					If sizeOfIndexData >= 1 Then
						If sectionTag <> SectionType.GEOMETRY_CUBE_VERTEX_INDEX Then numberOfIndexEntries = sizeOfIndexData / h92ueLExpX
						F42YvovLyP(numberOfIndexEntries)
						oNQu4w4VTf = indexOffset
						sCouEQjyUh = KyyS8WujD0DUK13MmIua(sectionReader, sizeOfIndexData)

						If sectionTag = SectionType.GEOMETRY_CUBE_NORMAL_INDEX Then BuildNormalIndexPaths()
					Else
						sCouEQjyUh = Nothing
					End If
				End If

			End If

			If singlePrecision Then
				eIJuMbeBBv = CopyVertexStream(CType(eIJuMbeBBv, ContiguousMemoryStream))
				DuVugJhqyb = DecompressNormalStream(CType(DuVugJhqyb, ContiguousMemoryStream))
			End If
		End Sub

		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Private Function CopyVertexStream(ByVal alignedVertexStream As ContiguousMemoryStream) As ContiguousMemoryStream

			Dim optimizedVertexMemoryStream As ContiguousMemoryStream
			Dim vertexReader As BinaryReader
			Dim vertexWriter As BinaryWriter
			Dim numberOfVerticesInCube%
			Dim index%
			Dim vertexCoordinate!

			If alignedVertexStream Is Nothing Then Return Nothing

			optimizedVertexMemoryStream = New ContiguousMemoryStream(CInt(alignedVertexStream.Length * 2))
			vertexReader = New BinaryReader(alignedVertexStream)
			vertexReader.BaseStream.Seek(0, SeekOrigin.Begin)
			vertexWriter = New BinaryWriter(optimizedVertexMemoryStream)
			vertexWriter.BaseStream.Seek(0, SeekOrigin.Begin)

			numberOfVerticesInCube = alignedVertexStream.Length / (4)

			For index = 1 To numberOfVerticesInCube

				vertexCoordinate = vertexReader.ReadSingle

				vertexWriter.Write(vertexCoordinate)

			Next
			Return optimizedVertexMemoryStream
		End Function

		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Private Function DecompressNormalStream(ByVal normalMemoryStream As ContiguousMemoryStream) As ContiguousMemoryStream

			Dim optimizedNormalMemoryStream As ContiguousMemoryStream
			Dim readerExporter As BinaryReader
			Dim exportWriter As BinaryWriter
			Dim numberOfNormalsInCube%
			Dim index%
			Dim normalCoordinate As Short

			If Not normalMemoryStream Is Nothing Then

				optimizedNormalMemoryStream = New ContiguousMemoryStream(CInt(normalMemoryStream.Length * 4))

				readerExporter = New BinaryReader(normalMemoryStream)
				readerExporter.BaseStream.Seek(0, SeekOrigin.Begin)

				exportWriter = New BinaryWriter(optimizedNormalMemoryStream)
				exportWriter.BaseStream.Seek(0, SeekOrigin.Begin)

				numberOfNormalsInCube = normalMemoryStream.Length / (2)

				For index = 1 To numberOfNormalsInCube
					normalCoordinate = readerExporter.ReadInt16

					exportWriter.Write(normalCoordinate / 10000)

				Next
				Return optimizedNormalMemoryStream
			End If
			Return Nothing
		End Function

		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Private Sub BuildNormalIndexPaths()

			Dim normalComponents As Double() = Nothing
			Dim normalIndices As Long() = Nothing
			Dim normalOctree As gMZHyae4VegnIZaagJM.yiPuegemLJbG5SCsNmS = Nothing
			Dim currentNormalIndex&
			Dim descentLevel%
			Dim resultingPath As List(Of List(Of Long)) = Nothing
			Dim trailingPathIndex As List(Of Long) = Nothing
			Dim trailingLevelList As List(Of Long) = Nothing
			Dim accumulatedNormalIndex As Long = 0
			Dim vertexIndex As Integer

			Try

				If i9HbTD4L48() Then
					fEiYCYTVt9(normalComponents, normalIndices)
				Else
					URNYFQgbct(normalComponents, normalIndices)
				End If

				For vertexIndex = 0 To normalIndices.Count - 1

					currentNormalIndex = normalIndices(vertexIndex)

					If vertexIndex = 0 Then

						resultingPath = New List(Of List(Of Long))
						trailingLevelList = New List(Of Long)
						trailingLevelList.Add(currentNormalIndex)

					Else

						trailingLevelList.Add(currentNormalIndex)

						If currentNormalIndex = -1 Then

							If accumulatedNormalIndex >= 0 Then

								accumulatedNormalIndex = currentNormalIndex
								trailingPathIndex = trailingLevelList
								trailingLevelList = New List(Of Long)

							Else

								resultingPath.Add(trailingPathIndex)
								accumulatedNormalIndex = currentNormalIndex

								If normalOctree Is Nothing Then
									normalOctree = New gMZHyae4VegnIZaagJM.yiPuegemLJbG5SCsNmS(resultingPath)
								ElseIf JQwC7OujFVy7jmtvuSMQ(New gMZHyae4VegnIZaagJM.yiPuegemLJbG5SCsNmS(resultingPath), normalOctree) Then
									oNQu4w4VTf = qHpb2751uD() - descentLevel
									F42YvovLyP(qHpb2751uD() - oNQu4w4VTf)
									Return
								End If

								resultingPath = New List(Of List(Of Long))
								descentLevel = vertexIndex + 1 -
											   trailingLevelList.Count
								trailingPathIndex = trailingLevelList
								trailingLevelList = New List(Of Long)

							End If

						ElseIf currentNormalIndex = -2 Then

							If accumulatedNormalIndex = -1 Then
								resultingPath.Add(trailingPathIndex)
							End If

							resultingPath.Add(trailingLevelList)
							trailingLevelList = New List(Of Long)
							accumulatedNormalIndex = currentNormalIndex

						End If

					End If

				Next

			Catch runtimeProblem As Exception

			End Try
		End Sub

		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Friend Overrides Function Optimize() As Long

			Dim sizeOfData As Long =
			a21uDP6hXg()

			If Not eIJuMbeBBv Is Nothing AndAlso nBxcuTuj1cqFVf82GxF2(eIJuMbeBBv) <> eIJuMbeBBv.Length Then eIJuMbeBBv = New ContiguousMemoryStream _
				(CType(BhPEeYujmgwMcV7TBypN(eIJuMbeBBv), Byte()), 0, CInt(eIJuMbeBBv.Length))

			If Not DuVugJhqyb Is Nothing AndAlso nBxcuTuj1cqFVf82GxF2(DuVugJhqyb) <> DuVugJhqyb.Length Then DuVugJhqyb = New ContiguousMemoryStream _
				(CType(BhPEeYujmgwMcV7TBypN(DuVugJhqyb), Byte()), 0, CInt(DuVugJhqyb.Length))

			If Not OEbuNZ64M2 Is Nothing AndAlso nBxcuTuj1cqFVf82GxF2(OEbuNZ64M2) <> OEbuNZ64M2.Length Then OEbuNZ64M2 = New ContiguousMemoryStream _
				(CType(BhPEeYujmgwMcV7TBypN(OEbuNZ64M2), Byte()), 0, CInt(OEbuNZ64M2.Length))

			If Not qROuiLE5k5 Is Nothing AndAlso nBxcuTuj1cqFVf82GxF2(qROuiLE5k5) <> qROuiLE5k5.Length Then qROuiLE5k5 = New ContiguousMemoryStream _
				(CType(BhPEeYujmgwMcV7TBypN(qROuiLE5k5), Byte()), 0, CInt(qROuiLE5k5.Length))

			If Not sCouEQjyUh Is Nothing AndAlso nBxcuTuj1cqFVf82GxF2(sCouEQjyUh) <> sCouEQjyUh.Length Then sCouEQjyUh = New ContiguousMemoryStream _
				(CType(BhPEeYujmgwMcV7TBypN(sCouEQjyUh), Byte()), 0, CInt(sCouEQjyUh.Length))

			Dim sizeOfOptmizedData As Long =
			a21uDP6hXg()

			Return sizeOfData - sizeOfOptmizedData

		End Function

	End Class
End Namespace
