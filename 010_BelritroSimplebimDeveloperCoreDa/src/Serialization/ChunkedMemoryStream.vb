Namespace Serialization

	''' <summary>
	'''  Represents a MemoryStream allocating data as chunks in order to avoid Large Object Heap (LOH) fragmentation
	''' </summary>
	''' <remarks>
	''' You can use it to avoid "out of memory" exceptions caused because a lot of memory was requested,
	''' however there is plenty of free space, but is it globally fragmented
	''' </remarks>
	<Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
	Public NotInheritable Class ChunkedMemoryStream : Inherits IO.Stream

		''' <summary>
		'''  Tamaño del bloque de datos que guarda
		''' </summary>
		Private _chunkSize As Integer

		''' <summary>
		'''  Lista de bloques de datos
		''' </summary>
		Private data As List(Of Byte())

		''' <summary>
		'''  Numero de bloques utilizados
		''' </summary>
		Private _chunksUsed As Integer

		Private _isClosed As Boolean

		''' <summary>
		'''  Index del bloque actual
		''' </summary>
		Private _currentChunkIndex As Integer

		''' <summary>
		'''  Posición en el bloque actual
		''' </summary>
		Private _currentPositionInChunk As Integer

		''' <summary>
		''' Bytes written into the last chunk. Every earlier chunk is full.
		''' </summary>
		Private _bytesUsedInLastChunk As Integer

		Private _currentStreamSizeChanged As Boolean

		Private _currentStreamSize As Integer

		Private positionChanged As Boolean

		Private currentStreamPosition As Integer

		''' <summary>
		''' Write buffer of 8192 bytes. Small writes collect here and reach the chunks only when
		''' flushed.
		''' </summary>
		Private currentBuffer As Byte() = New Byte(8191) {}

		Private currentBufferPosition As Integer

		Private currentBufferLength As Integer

		''' <summary>
		''' Reused for every WriteByte call so no array is allocated per byte.
		''' </summary>
		Private currentSingleByteArray As Byte() = New Byte(0) {}


		''' <summary>
		''' Initializes a new instance of the <see cref="ChunkedMemoryStream"/> class
		''' with the specified chunk size and no initial capacity
		''' </summary>
		''' <param name="chunkSize">The size of data chunks</param>
		Public Sub New(ByVal chunkSize As Integer)
			Me._chunkSize = chunkSize

			Me.data = New List(Of Byte())

			Me.currentBufferLength = Me.currentBuffer.Length

		End Sub

		''' <summary>
		'''  Returns always true
		''' </summary>
		Public Overrides ReadOnly Property CanRead As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		'''  Returns always true
		''' </summary>			
		Public Overrides ReadOnly Property CanWrite As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		'''  Returns always true
		''' </summary>	
		Public Overrides ReadOnly Property CanSeek As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		'''  Returns true if the stream is closed
		''' </summary>
		Public ReadOnly Property IsClosed As Boolean
			Get
				Return Me._isClosed
			End Get
		End Property

		Public ReadOnly Property ChunkSize As Integer
			Get
				Return Me._chunkSize
			End Get
		End Property

		''' <summary>
		'''  Gets the length of the stream
		''' </summary>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		Public Overrides ReadOnly Property Length As Long
			Get
				If Me.IsClosed Then
					Throw New InvalidOperationException()
				End If

				' Pending buffered writes must reach the chunks before the length is computed, or
				' they would not be counted.
				Me.FlushCurrentBuffer()

				' The size is cached and only recomputed after ChunksUsed or BytesUsedInLastChunk
				' has been set.
				If Me._currentStreamSizeChanged Then
					Me.RecalculateCurrentStreamSize()
				End If

				Return Me._currentStreamSize
			End Get
		End Property

		''' <summary>
		'''  Gets or sets the current stream position
		''' </summary>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		''' <exception cref="ArgumentOutOfRangeException">The argument value is less than 0
		''' or the argument value is greater than Length</exception>
		Public Overrides Property Position As Long
			Get
				If Me.IsClosed Then
					Throw New InvalidOperationException()
				End If

				Me.FlushCurrentBuffer()

				If Me.positionChanged Then
					Me.RecalculateCurrentStreamPosition()
				End If

				Return Me.currentStreamPosition
			End Get
			Set(ByVal value As Long)
				If Me.IsClosed Then
					Throw New InvalidOperationException()
				End If

				' Reading Position flushes the write buffer, so pending bytes land at the old
				' position before the position moves.
				If value = Me.Position Then
					Return
				End If

				If value < 0 OrElse value > Me.Length Then
					Throw New ArgumentOutOfRangeException()
				End If

				' A chunk size of 0, as CalculateChunkSize gives for 0 bytes, would divide by
				' zero.
				If Me.ChunkSize <> 0 Then
					' Splits an absolute position into chunk and offset. With ChunkSize 1000,
					' position 2150 gives chunk 2 at offset 150, and 2000 gives chunk 2 at offset
					' 0.
					Me.CurrentChunkIndex = CInt(Math.Floor(CDec(value \ Me.ChunkSize)))
					Me.CurrentPositionInChunk = CInt(value Mod Me.ChunkSize)
				Else
					Me.CurrentChunkIndex = 0
					Me.CurrentPositionInChunk = 0
				End If
			End Set
		End Property

		''' <summary>
		'''  Move to a position in the stream
		''' </summary>
		''' <param name="offset">A number of bytes to move before or after</param>
		''' <param name="loc">A reference point to use for moving</param>
		''' <returns>The new current position</returns>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		Public Overrides Function Seek(ByVal offset As Long, ByVal loc As IO.SeekOrigin) As Long
			Dim newPosition As Long

			If Me.IsClosed Then
				Throw New InvalidOperationException()
			End If

			Select Case loc
				Case IO.SeekOrigin.Begin
					newPosition = offset

				Case IO.SeekOrigin.Current
					' Position and Length both flush, so offsets count buffered bytes.
					newPosition = Me.Position + offset

				Case IO.SeekOrigin.End
					newPosition = Me.Length + offset

			End Select

			' The Position setter validates the range. An origin outside the three cases leaves
			' newPosition at 0.
			If newPosition <> Me.Position Then
				Me.Position = newPosition
			End If

			Return Me.Position
		End Function

		''' <summary>
		'''  Not supported
		''' </summary>
		''' <param name="value">The desired length of the stream in bytes.</param>
		Public Overrides Sub SetLength(ByVal value As Long)
			' The length only grows through writes.
			Throw New NotSupportedException()
		End Sub

		''' <summary>
		'''  Closes a stream
		''' </summary>
		Public Overrides Sub Close()
			Me._isClosed = True

			' Releases the chunks. Members that check IsClosed throw InvalidOperationException
			' from now on.
			Me.data = Nothing
		End Sub

		''' <summary>
		'''  Nothing to do here
		''' </summary>
		Public Overrides Sub Flush()
		End Sub

		''' <summary>
		''' Reads a sequence of bytes from the stream and advances the position
		''' within the stream by the number of bytes read
		''' </summary>
		''' <param name="buffer">The array to read into</param>
		''' <param name="offset">The offset in buffer to start copying</param>
		''' <param name="count">The count of bytes to read</param>
		''' <returns>The number of bytes read, or 0 at the end of the stream</returns>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		Public Overrides Function Read(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer
			If Me.IsClosed Then
				Throw New InvalidOperationException()
			End If

			Me.FlushCurrentBuffer()

			' With no chunk allocated there is nothing to read.
			If Me.ChunksUsed = 0 Then
				Return 0
			End If

			Dim remainingBytesCount As Integer, bytesRead As Integer, totalBytesRead As Integer

			If count > Me.Length - Me.Position Then
				count = CInt(Me.Length - Me.Position)
			End If

			Do While count > 0
				' An offset equal to ChunkSize means the current chunk is full. Moving to the next
				' chunk is deferred until the next access, so a write that fills a chunk leaves
				' the offset there.
				If Me.CurrentPositionInChunk = Me.ChunkSize Then
					Me.CurrentChunkIndex += 1
					Me.CurrentPositionInChunk = 0
				End If

				' Each pass copies at most the rest of the current chunk. With ChunkSize 1000,
				' offset 900 and count 250, it copies 100 and then 150.
				remainingBytesCount = Me.ChunkSize - Me.CurrentPositionInChunk

				If remainingBytesCount < count Then
					bytesRead = remainingBytesCount
				Else
					bytesRead = count
				End If

				Array.ConstrainedCopy(Me.data(Me.CurrentChunkIndex), Me.CurrentPositionInChunk, buffer, offset, bytesRead)

				offset += bytesRead

				count -= bytesRead

				Me.CurrentPositionInChunk += bytesRead

				totalBytesRead += bytesRead
			Loop

			Return totalBytesRead
		End Function

		''' <summary>
		'''  Reads a byte from the stream and advances the position within the stream
		'''	by one byte, or returns -1 if the stream holds no data
		''' </summary>
		''' <returns>The unsigned byte cast to an Integer, or -1 if the stream holds no data</returns>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		Public Overrides Function ReadByte() As Integer
			If Me.IsClosed Then
				Throw New InvalidOperationException()
			End If

			Me.FlushCurrentBuffer()

			If Me.ChunksUsed = 0 OrElse Me.Position >= Me.Length Then
				Return -1
			End If

			If Me.CurrentPositionInChunk = Me.ChunkSize Then
				Me.CurrentChunkIndex += 1
				Me.CurrentPositionInChunk = 0
			End If

			Me.CurrentPositionInChunk += 1

			' The offset was already advanced, so the byte read is the one before it.
			Return CInt(Me.data(Me.CurrentChunkIndex)(Me.CurrentPositionInChunk - 1))
		End Function

		''' <summary>
		'''  Writes a sequence of bytes to the stream and
		''' advances the current position by the number of bytes written
		''' </summary>
		''' <param name="buffer">An array of bytes</param>
		''' <param name="offset">The starting position in the buffer</param>
		''' <param name="count">The count of bytes to be written beginning from offset</param>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		Public Overrides Sub Write(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer)
			If Me.IsClosed Then
				Throw New InvalidOperationException()
			End If

			' When the bytes do not fit in the buffer, pending bytes are flushed first so they
			' keep their order. The new bytes then go straight into the chunks, bypassing the
			' buffer.
			If Me.currentBufferLength < Me.currentBufferPosition + count Then
				Me.FlushCurrentBuffer()
				Me.WriteToCurrentChunk(buffer, offset, count)
			Else
				Array.ConstrainedCopy(buffer, offset, Me.currentBuffer, Me.currentBufferPosition, count)

				Me.currentBufferPosition += count
			End If
		End Sub

		''' <summary>
		'''  Writes a byte to the stream and advances the current position by one byte
		''' </summary>
		''' <param name="value">The byte to write to the stream</param>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		Public Overrides Sub WriteByte(ByVal value As Byte)
			If Me.IsClosed Then
				Throw New InvalidOperationException()
			End If

			Me.EnsureSpaceForBytes(1)

			Me.currentSingleByteArray(0) = value
			Array.ConstrainedCopy(Me.currentSingleByteArray, 0, Me.currentBuffer, Me.currentBufferPosition, 1)
			Me.currentBufferPosition += 1
		End Sub

		''' <summary>
		'''  Converts the entire stream contents to a byte array.
		''' </summary>
		''' <returns>A byte array containing the current data in the stream.</returns>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		Public Function ToArray() As Byte()
			Dim result As Byte()
			Dim copyPosition As Integer

			' Length flushes pending writes and throws if the stream is closed, so the array
			' includes buffered bytes.
			result = New Byte(CInt(Me.Length) - 1) {}

			If Me.ChunksUsed > 0 Then
				copyPosition = 0
				For Each currentChunk As Byte() In Me.data
					' Full chunks copy ChunkSize bytes and the last copies only its used bytes.
					' For 2200 bytes in chunks of 1000, it copies 1000, 1000 and 200 at offsets 0,
					' 1000 and 2000.
					Array.ConstrainedCopy(currentChunk, 0, result, copyPosition * Me.ChunkSize, If(copyPosition = Me.ChunksUsed - 1, Me.BytesUsedInLastChunk, Me.ChunkSize))
					copyPosition += 1
				Next
			End If

			Return result
		End Function

		''' <summary>
		'''  Calculates a chunk size below the Large Object Heap threshold
		'''  that splits totalSize into equal chunks
		''' </summary>
		''' <param name="totalSize">The total number of bytes</param>
		''' <returns>The chunk size, or 0 if totalSize is 0</returns>
		Friend Shared Function CalculateChunkSize(ByVal totalSize As Integer) As Integer
			Dim result As Integer, maxChunkSize As Integer, chunkCount As Integer

			' Keeps each chunk below the 85,000-byte Large Object Heap threshold.
			maxChunkSize = 84000

			If totalSize = 0 Then
				result = 0
			Else
				chunkCount = 1
				' The smallest chunk count whose rounded-up share is under 84000. For 200000
				' bytes, 1 and 2 chunks give 200000 and 100000, and 3 chunks give 66667, which is
				' the result.
				Do While Math.Ceiling(totalSize / chunkCount) >= maxChunkSize
					chunkCount += 1
				Loop

				result = CInt(Math.Ceiling(totalSize / chunkCount))
			End If

			Return result
		End Function

		''' <summary>
		'''  Returns the number of used chunks
		''' </summary>
		Friend Function GetChunksUsed() As Integer
			Me.FlushCurrentBuffer()

			Return Me._chunksUsed
		End Function

		''' <summary>
		'''  Returns the chunk at the given index; for the last chunk only its used bytes
		''' </summary>
		''' <param name="chunkIndex">Index of the chunk to retrieve</param>
		''' <returns>The bytes of the chunk</returns>
		Friend Function GetBytesForChunk(ByVal chunkIndex As Integer) As Byte()
			Dim result As Byte()
			Dim currentChunk As Byte()

			Me.FlushCurrentBuffer()

			' Chunks other than the last are returned as the stream's own array, so changing them
			' changes the stream. The last is copied and trimmed to its used bytes.
			If chunkIndex <> Me.LastChunkIndex Then
				result = Me.data(chunkIndex)
				Return result
			End If

			currentChunk = New Byte(Me.BytesUsedInLastChunk - 1) {}
			Array.ConstrainedCopy(Me.data(chunkIndex), 0, currentChunk, 0, Me.BytesUsedInLastChunk)
			result = currentChunk
			Return result
		End Function

		''' <summary>
		'''  Writes count bytes from buffer into the chunks, beginning at the offset specified
		''' </summary>
		''' <param name="buffer">An array of bytes</param>
		''' <param name="offset">The offset of buffer in which the writing starts</param>
		''' <param name="count">Bytes count to be written</param>
		''' <exception cref="InvalidOperationException">The stream is closed</exception>
		Private Sub WriteToCurrentChunk(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer)
			Dim remaining As Integer, bytesToWrite As Integer

			If Me.IsClosed Then
				Throw New InvalidOperationException()
			End If

			Do While count > 0
				Me.EnsureWritableChunk()

				remaining = Me.ChunkSize - Me.CurrentPositionInChunk
				If remaining < count Then
					bytesToWrite = remaining
				Else
					bytesToWrite = count
				End If

				Array.ConstrainedCopy(buffer, offset, Me.data(Me.CurrentChunkIndex), Me.CurrentPositionInChunk, bytesToWrite)
				offset += bytesToWrite
				count -= bytesToWrite

				Me.CurrentPositionInChunk += bytesToWrite

				' The last chunk's usage only grows when a write passes its previous end.
				' Overwriting earlier bytes leaves the length unchanged.
				Me.UpdateBytesUsedInLastChunk()
			Loop
		End Sub

		Private Property CurrentChunkIndex As Integer
			Get
				Return Me._currentChunkIndex
			End Get
			Set(ByVal value As Integer)
				' Unchanged values return early so the cached position stays valid.
				If Me._currentChunkIndex = value Then
					Return
				End If

				Me._currentChunkIndex = value
				Me.positionChanged = True
			End Set
		End Property

		Private ReadOnly Property LastChunkIndex As Integer
			Get
				Return Me._chunksUsed - 1
			End Get
		End Property

		Private Property ChunksUsed As Integer
			Get
				Return Me._chunksUsed
			End Get
			Set(ByVal value As Integer)
				Me._chunksUsed = value
				' Any change marks the cached length as stale.
				Me._currentStreamSizeChanged = True
			End Set
		End Property

		Private Property CurrentPositionInChunk As Integer
			Get
				Return Me._currentPositionInChunk
			End Get
			Set(ByVal value As Integer)
				If Me._currentPositionInChunk = value Then
					Return
				End If

				Me._currentPositionInChunk = value
				Me.positionChanged = True
			End Set
		End Property

		Private Property BytesUsedInLastChunk As Integer
			Get
				Return Me._bytesUsedInLastChunk
			End Get
			Set(ByVal value As Integer)
				Me._bytesUsedInLastChunk = value
				Me._currentStreamSizeChanged = True
			End Set
		End Property

		''' <summary>
		'''  Recalculates the length of the stream
		''' </summary>
		Private Sub RecalculateCurrentStreamSize()
			If Me.ChunksUsed = 0 Then
				Me._currentStreamSize = 0
			Else
				' All chunks but the last are full. With ChunkSize 1000, 3 chunks and 200 bytes in
				' the last, the length is 2 * 1000 + 200 = 2200.
				Me._currentStreamSize = (Me.ChunksUsed - 1) * Me.ChunkSize + Me.BytesUsedInLastChunk
			End If

			Me._currentStreamSizeChanged = False
		End Sub

		''' <summary>
		'''  Recalculates the current stream position from the current chunk and the position in it
		''' </summary>
		Private Sub RecalculateCurrentStreamPosition()
			If Me.ChunksUsed = 0 Then
				Me.currentStreamPosition = 0
			Else
				' With ChunkSize 1000, chunk 2 and offset 150, the position is 2150.
				Me.currentStreamPosition = Me.CurrentChunkIndex * Me.ChunkSize + Me.CurrentPositionInChunk
			End If

			Me.positionChanged = False
		End Sub

		''' <summary>
		'''  Makes sure that the current chunk has room to write
		''' </summary>
		Private Sub EnsureWritableChunk()
			' The first write allocates the first chunk.
			If Me.ChunksUsed = 0 Then
				Me.AddFirstChunk()
				Return
			End If

			' For a full chunk, a new chunk is appended if it is the last one. Otherwise writing
			' continues in the following chunk, which is already allocated.
			If Me.CurrentPositionInChunk = Me.ChunkSize Then
				If Me.CurrentChunkIndex = Me.LastChunkIndex Then
					Me.AddChunk()
				Else
					Me.CurrentChunkIndex += 1
					Me.CurrentPositionInChunk = 0
				End If
			ElseIf Me.CurrentChunkIndex = Me.ChunksUsed AndAlso Me.CurrentPositionInChunk = 0 Then
				Me.AddChunk()
			End If
		End Sub

		''' <summary>
		'''  Allocates the first chunk
		''' </summary>
		Private Sub AddFirstChunk()
			Dim newChunk As Byte()

			newChunk = New Byte(Me.ChunkSize - 1) {}
			Me.data.Add(newChunk)

			Me.ChunksUsed = 1
			Me.CurrentChunkIndex = 0
			Me.CurrentPositionInChunk = 0
			Me.BytesUsedInLastChunk = 0
		End Sub

		''' <summary>
		'''  Allocates a new chunk at the end and moves to it
		''' </summary>
		Private Sub AddChunk()
			Dim newChunk As Byte()

			newChunk = New Byte(Me.ChunkSize - 1) {}
			Me.data.Add(newChunk)

			Me.ChunksUsed += 1
			' The new chunk becomes the current one, at offset 0.
			Me.CurrentChunkIndex = Me.LastChunkIndex
			Me.CurrentPositionInChunk = 0
			Me.BytesUsedInLastChunk = 0
		End Sub

		''' <summary>
		'''  Updates the number of bytes used in the last chunk
		''' </summary>
		Private Sub UpdateBytesUsedInLastChunk()
			If Me.CurrentChunkIndex = Me.LastChunkIndex AndAlso Me.CurrentPositionInChunk > Me.BytesUsedInLastChunk Then
				Me.BytesUsedInLastChunk = Me.CurrentPositionInChunk
			End If
		End Sub

		''' <summary>
		'''  Makes sure that the write buffer has room for an additional byteCount bytes,
		'''  flushing it into the chunks otherwise
		''' </summary>
		''' <param name="byteCount">The number of bytes to ensure</param>
		Private Sub EnsureSpaceForBytes(ByVal byteCount As Integer)
			' Flushing empties the whole buffer, so byteCount must not exceed its 8192 bytes.
			If Me.currentBufferPosition + byteCount > Me.currentBufferLength Then
				Me.FlushCurrentBuffer()
			End If
		End Sub

		''' <summary>
		'''  Writes the pending bytes of the write buffer into the chunks
		''' </summary>
		Private Sub FlushCurrentBuffer()
			Dim bytesToFlush As Integer

			If Me.currentBufferPosition > 0 Then
				bytesToFlush = Me.currentBufferPosition
				' The buffer position is reset before the chunks are written, so a write that
				' throws leaves no pending bytes to write again.
				Me.currentBufferPosition = 0
				Me.WriteToCurrentChunk(Me.currentBuffer, 0, bytesToFlush)
			End If
		End Sub

		Public Sub WriteBoolean(ByVal item As Boolean)
			Me.EnsureSpaceForBytes(1)

			' BitConverter encodes a Boolean as one byte, 1 for True and 0 for False.
			Me.currentBuffer(Me.currentBufferPosition) = BitConverter.GetBytes(item)(0)
			Me.currentBufferPosition += 1
		End Sub

		''' <summary>
		''' This reads the chunks directly without flushing the write buffer, so bytes still pending
		''' there are not seen.
		''' </summary>
		Public Function ReadBoolean() As Boolean
			' With no chunks this returns False, not -1 as ReadByte does.
			If Me.ChunksUsed = 0 Then
				Return False
			End If

			If Me.CurrentPositionInChunk = Me.ChunkSize Then
				Me.CurrentChunkIndex += 1
				Me.CurrentPositionInChunk = 0
			End If

			Me.CurrentPositionInChunk += 1

			' Any nonzero byte reads as True.
			Return Me.data(Me.CurrentChunkIndex)(Me.CurrentPositionInChunk - 1) <> 0
		End Function

		Public Sub WriteInt16(ByVal item As Int16)
			Me.EnsureSpaceForBytes(2)

			' Values are stored in BitConverter's machine byte order, matching the typed readers.
			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Me.currentBuffer, Me.currentBufferPosition, 2)
			Me.currentBufferPosition += 2

		End Sub

		Public Function ReadInt16() As Int16
			Dim returnValue As Int16, arrayRead As Byte()

			If Me.CurrentPositionInChunk = Me.ChunkSize Then
				Me.CurrentChunkIndex += 1
				Me.CurrentPositionInChunk = 0
			End If

			' The fast path reads straight from the chunk when the value fits. Otherwise the value
			' straddles two chunks and Read assembles it. With ChunkSize 1000 and offset 999, one
			' byte remains, so Read is used.
			If Me.ChunkSize - Me.CurrentPositionInChunk >= 2 Then
				Me.CurrentPositionInChunk += 2
				returnValue = BitConverter.ToInt16(Me.data(Me.CurrentChunkIndex), Me.CurrentPositionInChunk - 2)
			Else
				arrayRead = New Byte(1) {}
				Me.Read(arrayRead, 0, 2)
				returnValue = BitConverter.ToInt16(arrayRead, 0)
			End If

			Return returnValue
		End Function

		''' <summary>
		'''  Writes the given item into the stream
		''' </summary>
		''' <param name="item">The Int32 to write</param>
		Public Sub WriteInt32(ByVal item As Int32)
			Me.EnsureSpaceForBytes(4)

			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Me.currentBuffer, Me.currentBufferPosition, 4)
			Me.currentBufferPosition += 4
		End Sub

		''' <summary>
		'''  Reads an Int32 value from the stream
		''' </summary>
		''' <returns>The Int32 value</returns>
		Public Function ReadInt32() As Int32
			Dim returnValue As Int32, arrayRead As Byte()

			Me.FlushCurrentBuffer()

			If Me.Length - Me.Position < 4 Then
				Throw New IO.EndOfStreamException()
			End If

			If Me.CurrentPositionInChunk = Me.ChunkSize Then
				Me.CurrentChunkIndex += 1
				Me.CurrentPositionInChunk = 0
			End If

			If Me.ChunkSize - Me.CurrentPositionInChunk >= 4 Then
				Me.CurrentPositionInChunk += 4
				returnValue = BitConverter.ToInt32(Me.data(Me.CurrentChunkIndex), Me.CurrentPositionInChunk - 4)
			Else
				arrayRead = New Byte(3) {}
				Me.Read(arrayRead, 0, 4)
				returnValue = BitConverter.ToInt32(arrayRead, 0)
			End If

			Return returnValue
		End Function

		''' <summary>
		'''  Writes an item into the stream
		''' </summary>
		''' <param name="item">The Single value</param>
		Public Sub WriteSingle(ByVal item As Single)
			Me.EnsureSpaceForBytes(4)

			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Me.currentBuffer, Me.currentBufferPosition, 4)
			Me.currentBufferPosition += 4
		End Sub

		''' <summary>
		'''  Reads a Single from the stream
		''' </summary>
		''' <returns>The Single value</returns>
		Public Function ReadSingle() As Single
			Dim returnValue As Single, arrayRead As Byte()

			If Me.CurrentPositionInChunk = Me.ChunkSize Then
				Me.CurrentChunkIndex += 1
				Me.CurrentPositionInChunk = 0
			End If

			If Me.ChunkSize - Me.CurrentPositionInChunk < 4 Then
				arrayRead = New Byte(3) {}
				Me.Read(arrayRead, 0, 4)
				returnValue = BitConverter.ToSingle(arrayRead, 0)

				Return returnValue
			End If

			Me.CurrentPositionInChunk += 4
			returnValue = BitConverter.ToSingle(Me.data(Me.CurrentChunkIndex), Me.CurrentPositionInChunk - 4)

			Return returnValue
		End Function


		''' <summary>
		'''  Writes the given item into the stream
		''' </summary>
		''' <param name="item">The Int64 to write</param>
		Public Sub WriteInt64(ByVal item As Int64)
			Me.EnsureSpaceForBytes(8)

			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Me.currentBuffer, Me.currentBufferPosition, 8)
			Me.currentBufferPosition += 8
		End Sub

		''' <summary>
		'''  Reads an Int64 value from the stream
		''' </summary>
		''' <returns>The Int64 value</returns>
		Public Function ReadInt64() As Int64
			Dim returnValue As Int64, arrayRead As Byte()

			If Me.CurrentPositionInChunk = Me.ChunkSize Then
				Me.CurrentChunkIndex += 1
				Me.CurrentPositionInChunk = 0
			End If

			If Me.ChunkSize - Me.CurrentPositionInChunk < 8 Then
				arrayRead = New Byte(7) {}
				Me.Read(arrayRead, 0, 8)
				Return BitConverter.ToInt64(arrayRead, 0)
			End If

			Me.CurrentPositionInChunk += 8
			returnValue = BitConverter.ToInt64(Me.data(Me.CurrentChunkIndex), Me.CurrentPositionInChunk - 8)

			Return returnValue
		End Function


		''' <summary>
		'''  Writes the given item into the stream
		''' </summary>
		''' <param name="item">The Double value</param>
		Public Sub WriteDouble(ByVal item As Double)
			Me.EnsureSpaceForBytes(8)

			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Me.currentBuffer, Me.currentBufferPosition, 8)
			Me.currentBufferPosition += 8
		End Sub

		''' <summary>
		'''  Reads a Double from the stream
		''' </summary>
		''' <returns>The Double value</returns>
		Public Function ReadDouble() As Double
			Dim returnValue As Double, arrayRead As Byte()

			If Me.CurrentPositionInChunk = Me.ChunkSize Then
				Me.CurrentChunkIndex += 1
				Me.CurrentPositionInChunk = 0
			End If

			If Me.ChunkSize - Me.CurrentPositionInChunk >= 8 Then
				Me.CurrentPositionInChunk += 8
				returnValue = BitConverter.ToDouble(Me.data(Me.CurrentChunkIndex), Me.CurrentPositionInChunk - 8)
			Else
				arrayRead = New Byte(7) {}
				Me.Read(arrayRead, 0, 8)
				returnValue = BitConverter.ToDouble(arrayRead, 0)
			End If

			Return returnValue
		End Function

		''' <summary>
		'''  Writes the given item into the stream
		''' </summary>
		''' <param name="item">The String value</param>
		Public Sub WriteString(ByVal item As String)
			Dim itemByteSize As Integer, itemBytes As Byte()

			' A string is stored as UTF-16 code units, two bytes each, with no length written.
			' "abc" takes 6 bytes, so the reader must know the length.
			itemByteSize = item.Length * 2

			itemBytes = New Byte(itemByteSize - 1) {}

			' Strings up to 4096 characters fit in the buffer. Longer ones go through Write, which
			' flushes first and writes straight into the chunks.
			If itemByteSize <= Me.currentBufferLength Then
				Me.EnsureSpaceForBytes(itemByteSize)

				Buffer.BlockCopy(item.ToCharArray(), 0, itemBytes, 0, itemBytes.Length)

				Array.ConstrainedCopy(itemBytes, 0, Me.currentBuffer, Me.currentBufferPosition, itemByteSize)
				Me.currentBufferPosition += itemByteSize
			Else
				Buffer.BlockCopy(item.ToCharArray(), 0, itemBytes, 0, itemBytes.Length)

				Me.Write(itemBytes, 0, itemBytes.Length)
			End If
		End Sub

	End Class
End Namespace
