Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.Belritro.Lorrevan.Developer.Core.DataCube.Collections

    ''' <summary>
    ''' A byte array that guarantees to be organized in chunks of maxChunkSize elements.
    ''' This avoids the fragmentation on MS .NET (Large object heap) and helps to deserialize large DataCubes.
    ''' </summary>
    <Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
    Public Class ChunkedByteArray

        Private _maxChunkSize As Integer
        Private _chunks As List(Of Byte())

        ''' <summary>
        ''' Create from chunked stream
        ''' </summary>
        Public Sub New(ByVal stream As Serialization.ChunkedMemoryStream)

            _maxChunkSize = stream.ChunkSize

            _chunks = New List(Of Byte())(stream.ChunksCount)

            For chunkIndex = 0 To stream.ChunksCount - 1

                Me._chunks.Add(stream.GetChunk(chunkIndex))

            Next

        End Sub

        ''' <summary>
        ''' Create from serialized data
        ''' </summary>
        Public Sub New(ByVal reader As Serialization.StreamSectionReader)

            Dim length As Integer = reader.ReadInt32()

            Dim chunkSize As Integer = Serialization.ChunkedMemoryStream.GetChunkSize(length)

            ' "/" divides as floating point, so Ceiling counts a partial last chunk; for length 10
            ' and chunkSize 4 this gives 3 chunks. A length of 0 gives no chunks.
            Dim neededChunks As Integer = CInt(System.Math.Ceiling(length / chunkSize))
            _chunks = New List(Of Byte())(neededChunks)

            Dim maxChunkIndex As Integer = neededChunks - 1

            For chunkIndex = 0 To maxChunkIndex

                ' The last chunk holds only the remainder; for length 10 and chunkSize 4 it reads
                ' 10 - 2 * 4 = 2 bytes.
                If chunkIndex = neededChunks - 1 Then
                    'last chunk, need to read only the rest of the array to avoid going beyond the end of stream
                    _chunks.Add(reader.ReadBytes(length - chunkIndex * chunkSize))

                Else
                    _chunks.Add(reader.ReadBytes(chunkSize))
                End If
            Next

        End Sub

        ''' <summary>
        ''' Total length accross all chunks
        ''' </summary>
        Public ReadOnly Property Length() As Integer
            Get
                Dim totalSize As Integer = 0
                Dim maxChunkIndex As Integer = _chunks.Count - 1
                For chunkIndex = 0 To maxChunkIndex

                    ' This sums the actual chunk lengths, so a shorter last chunk is counted
                    ' exactly.
                    totalSize += _chunks(chunkIndex).Length

                Next

                Return totalSize
            End Get
        End Property

        ''' <summary>
        ''' Compare two chunked arrays
        ''' </summary>
        Public Function Equals(ByVal other As ChunkedByteArray) As Boolean

            ' Buffers with equal content but different chunk sizes count as unequal.
            If _maxChunkSize <> other._maxChunkSize Then
                Return False
            End If

            If _chunks.Count <> other._chunks.Count Then
                Return False
            End If

            Dim maxChunk = _chunks.Count - 1
            For chunkIdx = 0 To maxChunk

                ' This checks the chunk lengths as well as each byte.
                If Not Enumerable.SequenceEqual(_chunks(chunkIdx), other._chunks(chunkIdx)) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Gets a chunked stream with all the content
        ''' </summary>
        Public Function GetStream() As Serialization.ChunkedMemoryStream
            Dim ms As Serialization.ChunkedMemoryStream

            ' The new stream keeps this buffer's chunk size, and the chunks are written in their
            ' stored order.
            ms = New Serialization.ChunkedMemoryStream(_maxChunkSize)

            Dim lastChunk As Integer = _chunks.Count - 1

            Dim chunkIndex = 0
            Do While (chunkIndex <= lastChunk)

                ms.Write(_chunks(chunkIndex), 0, _chunks(chunkIndex).Length)

                chunkIndex += 1
            Loop

            Return ms
        End Function

        ''' <summary>
        ''' Serialize to the write in chunk
        ''' </summary>
        Friend Sub WriteSections(ByVal writer As Serialization.StreamSectionWriter)

            Dim maxChunkIndex As Integer

            ' The total length must come first, because the reading constructor reads it back to
            ' work out the chunk count and sizes.
            writer.WriteInt32(Length)

            maxChunkIndex = _chunks.Count - 1

            Dim chunkIdx As Integer = 0
            Do While (chunkIdx <= maxChunkIndex)

                writer.WriteBytes(_chunks(chunkIdx))

                chunkIdx += 1
            Loop

        End Sub

        ''' <summary>
        ''' Simplified serialization directly to stream
        ''' </summary>
        Friend Sub SaveChunks(stream As IO.Stream)

            Dim chunkIndex As Integer = Nothing

            ' This writes a 4-byte length prefix in the machine's byte order, followed by the raw
            ' chunk bytes with no separators.
            stream.Write(BitConverter.GetBytes(Me.Length()), 0, 4)
            Dim lastChunk As Integer = _chunks.Count - 1

            chunkIndex = 0
            Do While (chunkIndex <= lastChunk)

                stream.Write(_chunks(chunkIndex), 0, _chunks(chunkIndex).Length)
                chunkIndex += 1
            Loop

        End Sub


    End Class

End Namespace
