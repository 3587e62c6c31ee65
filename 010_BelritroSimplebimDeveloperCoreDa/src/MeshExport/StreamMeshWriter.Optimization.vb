Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Cube

Imports System.IO

Namespace Global.MeshExport
	Partial Friend NotInheritable Class StreamMeshWriter
		Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

		''' <summary>
		''' Reads one geometry section into the inherited streams and counts. The leading boolean
		''' picks the layout: one with a normal encoding, a normal block and a normal index block,
		''' or one with positions and indices only. Float tags mark 12-byte vertex records and the
		''' other tags 24-byte ones, and single-precision streams are rewritten at the end.
		''' </summary>
		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Friend Sub ReadSection(ByVal sectionReader As StreamSectionReader, _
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

			' Float tags mean three 4-byte singles per vertex and the other tags three 8-byte
			' doubles. For example, a 240-byte vertex block holds 20 records at stride 12 or 10 at
			' stride 24.
			If sectionTag = SectionType.GEOMETRY_CUBE_FLOAT OrElse _
			   sectionTag = SectionType.GEOMETRY_CUBE_FLOAT_COMPACT OrElse _
			   sectionTag = SectionType.GEOMETRY_CUBE_FLOAT_INDEXED Then
				singlePrecision = True
				vertexStride = 12
			Else
				singlePrecision = False
				vertexStride = 24
			End If

			' Every field is read in stream order, so the reads must keep this sequence; swapping
			' any two would misalign each later field.
			If ReadBooleanValue(sectionReader) Then

				indexEncoding = CType(ReadByteValue(sectionReader), MeshEncoding.ElementKind)
				normalEncoding = CType(ReadByteValue(sectionReader), MeshEncoding.ElementKind)

				sizeOfVertices = ReadInt32Value(sectionReader)
				vertexStream = ReadStreamBlock(sectionReader, sizeOfVertices)
				numberOfVertices = sizeOfVertices / vertexStride
				SetVertexCount(numberOfVertices)

				sizeOfNormals = ReadInt32Value(sectionReader)
				normalStream = ReadStreamBlock(sectionReader, sizeOfNormals)

				numberOfElements = ReadInt32Value(sectionReader)
				SetTriangleCount(numberOfElements)

				sizeOfElements = ReadInt32Value(sectionReader)
				indexStream = ReadStreamBlock(sectionReader, sizeOfElements)

				sizeOfNormalIndices = ReadInt32Value(sectionReader)
				normalIndexStream = ReadStreamBlock(sectionReader, sizeOfNormalIndices)

				' The plain and compact float tags end the section here, and only the other tags
				' carry face index data after the normal index block.
				If sectionTag <> SectionType.GEOMETRY_CUBE_FLOAT AndAlso _
				   sectionTag <> SectionType.GEOMETRY_CUBE_FLOAT_COMPACT Then

					' Only the vertex-index tag stores its entry count and offset. For the other
					' tags the entry count comes from the block size below, and indexOffset stays
					' 0, so m_NormalCount is set to 0.
					If sectionTag = SectionType.GEOMETRY_CUBE_VERTEX_INDEX Then
						numberOfIndexEntries = ReadInt32Value(sectionReader)
						indexOffset = ReadInt32Value(sectionReader)
					End If

					sizeOfIndexData = ReadInt32Value(sectionReader)

					' A size of -1 or 0 means there is no face index block, and both face streams
					' are cleared. With 0, one more Int32 follows in the stream and is consumed.
					If sizeOfIndexData = -1 Then
						p4burdKNC9 = False
						faceIndexStream = Nothing
						headerStream = Nothing
					ElseIf sizeOfIndexData = 0 Then
						sizeOfIndexTree = ReadInt32Value(sectionReader)
						p4burdKNC9 = False
						faceIndexStream = Nothing
						headerStream = Nothing
					Else
						' For the other tags the entry count is the block size divided by the
						' numeric value of the index encoding.
						If sectionTag <> SectionType.GEOMETRY_CUBE_VERTEX_INDEX Then numberOfIndexEntries = sizeOfIndexData / indexEncoding
						SetSkippedCount(numberOfIndexEntries)
						m_NormalCount = indexOffset
						faceIndexStream = ReadStreamBlock(sectionReader, sizeOfIndexData)

						sizeOfIndexTree = ReadInt32Value(sectionReader)
						headerStream = ReadStreamBlock(sectionReader, sizeOfIndexTree)

						' This runs after SetSkippedCount, because BuildNormalIndexPaths reads the
						' skipped count when it trims it.
						If sectionTag = SectionType.GEOMETRY_CUBE_NORMAL_INDEX Then BuildNormalIndexPaths()
					End If
				End If

			Else

				' This layout has no normal encoding, normal block, normal index block or header
				' block, so it reads fewer fields than the branch above.
				indexEncoding = CType(ReadByteValue(sectionReader), MeshEncoding.ElementKind)

				sizeOfVertices = ReadInt32Value(sectionReader)
				vertexStream = ReadStreamBlock(sectionReader, sizeOfVertices)
				numberOfVertices = sizeOfVertices / vertexStride
				SetVertexCount(numberOfVertices)

				numberOfElements = ReadInt32Value(sectionReader)
				SetTriangleCount(numberOfElements)

				sizeOfElements = ReadInt32Value(sectionReader)
				indexStream = ReadStreamBlock(sectionReader, sizeOfElements)

				If sectionTag <> SectionType.GEOMETRY_CUBE_FLOAT AndAlso _
				   sectionTag <> SectionType.GEOMETRY_CUBE_FLOAT_COMPACT Then

					If sectionTag = SectionType.GEOMETRY_CUBE_VERTEX_INDEX Then
						numberOfIndexEntries = ReadInt32Value(sectionReader)
						indexOffset = ReadInt32Value(sectionReader)
					End If

					sizeOfIndexData = ReadInt32Value(sectionReader)

					' Any size below 1 means there is no face index block. Unlike the other
					' layout, no extra size follows in this case.
					If sizeOfIndexData >= 1 Then
						If sectionTag <> SectionType.GEOMETRY_CUBE_VERTEX_INDEX Then numberOfIndexEntries = sizeOfIndexData / indexEncoding
						SetSkippedCount(numberOfIndexEntries)
						m_NormalCount = indexOffset
						faceIndexStream = ReadStreamBlock(sectionReader, sizeOfIndexData)

						If sectionTag = SectionType.GEOMETRY_CUBE_NORMAL_INDEX Then BuildNormalIndexPaths()
					Else
						faceIndexStream = Nothing
					End If
				End If

			End If

			' The rewrite happens after all blocks are read, so the vertex count above was already
			' derived from the 12-byte stride.
			If singlePrecision Then
				vertexStream = CopyVertexStream(CType(vertexStream, ContiguousMemoryStream))
				normalStream = DecompressNormalStream(CType(normalStream, ContiguousMemoryStream))
			End If
		End Sub

		''' <summary>
		''' Copies the vertex block value by value into a new stream, reading from the start
		''' whatever the source position was. It returns Nothing for a Nothing input. The value
		''' count is length / 4, so a 36-byte block gives 9 singles, which is three vertices.
		''' </summary>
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

		''' <summary>
		''' Expands 2-byte normal components into doubles by dividing each Int16 by 10000, so 5000
		''' becomes 0.5 and -10000 becomes -1.0. The component count is length / 2, so 12 bytes give
		''' six components, which is two normals. It returns Nothing for a Nothing input.
		''' </summary>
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

					' The / operator always gives a Double, so each component is written as 8
					' bytes. This is why the output buffer is four times the input length.
					exportWriter.Write(normalCoordinate / 10000)

				Next
				Return optimizedNormalMemoryStream
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Fills a component array and an index array through one of two helpers, chosen by
		''' HasNormals, and then scans the indices, treating -1 and -2 as markers that close groups.
		''' Any exception ends the scan, and the counts stay as they were at that point.
		''' </summary>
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

				If HasNormals() Then
					fEiYCYTVt9(normalComponents, normalIndices)
				Else
					URNYFQgbct(normalComponents, normalIndices)
				End If

				For vertexIndex = 0 To normalIndices.Count - 1

					currentNormalIndex = normalIndices(vertexIndex)

					' The first entry only opens the lists. It is never handled as a marker, even
					' when it is -1 or -2.
					If vertexIndex = 0 Then

						resultingPath = New List(Of List(Of Long))
						trailingLevelList = New List(Of Long)
						trailingLevelList.Add(currentNormalIndex)

					Else

						trailingLevelList.Add(currentNormalIndex)

						' accumulatedNormalIndex holds the last marker seen and starts at 0. The
						' first -1 only parks the closed list in trailingPathIndex, and every
						' later -1 finishes resultingPath.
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
									' With a skipped count of 100 and descentLevel 40,
									' m_NormalCount becomes 60 and the skipped count becomes 40.
									m_NormalCount = GetSkippedCount() - descentLevel
									SetSkippedCount(GetSkippedCount() - m_NormalCount)
									Return
								End If

								resultingPath = New List(Of List(Of Long))
								' descentLevel is the position where the list just closed began.
								' For example, a 4-entry list ending at vertexIndex 9 gives 9 + 1
								' - 4 = 6.
								descentLevel = vertexIndex + 1 -
											   trailingLevelList.Count
								trailingPathIndex = trailingLevelList
								trailingLevelList = New List(Of Long)

							End If

						ElseIf currentNormalIndex = -2 Then

							' After a -1, the parked list is added first, so a path keeps its -1
							' group ahead of the -2 groups that follow it.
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

		''' <summary>
		''' Replaces each of five streams whose capacity is larger than its length with a new stream
		''' over the same buffer, limited to that length. It returns the a21uDP6hXg value taken
		''' before minus the one taken after.
		''' </summary>
		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Friend Overrides Function Optimize() As Long

			Dim sizeOfData As Long =
			a21uDP6hXg()

			' The buffer is passed with offset 0 and count Length, so only the first Length bytes
			' are exposed. For example, a capacity of 4096 with a length of 1000 gives a 1000-byte
			' stream.
			If Not vertexStream Is Nothing AndAlso GetStreamCapacity(vertexStream) <> vertexStream.Length Then vertexStream = New ContiguousMemoryStream _
				(CType(GetStreamBuffer(vertexStream), Byte()), 0, CInt(vertexStream.Length))

			If Not normalStream Is Nothing AndAlso GetStreamCapacity(normalStream) <> normalStream.Length Then normalStream = New ContiguousMemoryStream _
				(CType(GetStreamBuffer(normalStream), Byte()), 0, CInt(normalStream.Length))

			If Not indexStream Is Nothing AndAlso GetStreamCapacity(indexStream) <> indexStream.Length Then indexStream = New ContiguousMemoryStream _
				(CType(GetStreamBuffer(indexStream), Byte()), 0, CInt(indexStream.Length))

			If Not normalIndexStream Is Nothing AndAlso GetStreamCapacity(normalIndexStream) <> normalIndexStream.Length Then normalIndexStream = New ContiguousMemoryStream _
				(CType(GetStreamBuffer(normalIndexStream), Byte()), 0, CInt(normalIndexStream.Length))

			If Not faceIndexStream Is Nothing AndAlso GetStreamCapacity(faceIndexStream) <> faceIndexStream.Length Then faceIndexStream = New ContiguousMemoryStream _
				(CType(GetStreamBuffer(faceIndexStream), Byte()), 0, CInt(faceIndexStream.Length))

			Dim sizeOfOptmizedData As Long =
			a21uDP6hXg()

			Return sizeOfData - sizeOfOptmizedData

		End Function

	End Class
End Namespace
