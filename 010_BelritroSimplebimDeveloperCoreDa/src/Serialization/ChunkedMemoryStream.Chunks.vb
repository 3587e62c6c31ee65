' Implements a seekable read/write Stream whose bytes live in a list of equal-size arrays, with an
' 8192-byte write buffer in front of them. Writes, including the typed WriteInt32, WriteDouble and
' similar helpers, first land in that buffer; FlushWriteBuffer pushes them into the chunks through
' WritePrimitive, which adds chunks as needed. Every read path, Length, Position and the chunk
' accessors flush first, so buffered bytes are always visible before anything is read or measured.
' Length and Position are cached and recomputed only after the chunk count, last chunk fill, chunk
' index or in-chunk offset changes.
Imports System.IO

Namespace Serialization

    ' Stores the data in a list of fixed-size chunks instead of one large array,
    ' so that no single allocation grows beyond the chunk size.
    <Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
    Public NotInheritable Class ChunkedMemoryStream
        Inherits Stream

        ''' <summary>
        ''' Fixed size of every chunk array; the last chunk is allocated at full size even when only
        ''' partly filled.
        ''' </summary>
        Private _chunkSize As Integer
        Private _chunks As List(Of Byte())
        ''' <summary>
        ''' Number of chunks added so far, kept separately from the list so that Length can be
        ''' derived from it.
        ''' </summary>
        Private _chunkCount As Integer
        Private _isClosed As Boolean
        ''' <summary>
        ''' The current position is held as a chunk index plus an offset inside that chunk; both may
        ''' equal the chunk size, meaning the chunk is used up.
        ''' </summary>
        Private _currentChunkIndex As Integer
        Private _positionInChunk As Integer
        ''' <summary>
        ''' Bytes actually written into the last chunk, so the total length is (ChunkCount - 1) *
        ''' ChunkSize + this value.
        ''' </summary>
        Private _lastChunkLength As Integer
        ''' <summary>
        ''' The changed flags mark _length and _position as stale so that they are recomputed on the
        ''' next Length or Position read.
        ''' </summary>
        Private _lengthChanged As Boolean
        Private _length As Integer
        Private _positionChanged As Boolean
        Private _position As Integer
        ''' <summary>
        ''' Bytes written but not yet copied into the chunks; _writeBufferPosition counts how many
        ''' are pending.
        ''' </summary>
        Private _writeBuffer As Byte()
        Private _writeBufferPosition As Integer
        Private _writeBufferSize As Integer
        ''' <summary>
        ''' One-byte scratch array reused by WriteByte.
        ''' </summary>
        Private _oneByte As Byte()

        Public Sub New(chunkSize As Integer)
            ' The write buffer size is fixed at 8192 bytes no matter what the chunk size is.
            _writeBuffer = New Byte(8191) {}
            _oneByte = New Byte(0) {}
            _chunkSize = chunkSize
            _chunks = New List(Of Byte())()
            _writeBufferSize = _writeBuffer.Length
        End Sub

        '== Members from Stream class == 
        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return _isClosed
            End Get
        End Property

        Public ReadOnly Property ChunkSize() As Integer
            Get
                Return _chunkSize
            End Get
        End Property

        Public Overrides ReadOnly Property Length() As Long
            Get
                If IsClosed Then
                    Throw New InvalidOperationException()
                End If

                ' Flushing first makes pending buffered writes count toward the length.
                FlushWriteBuffer()

                If _lengthChanged Then
                    CalculateLength()
                End If

                Return _length
            End Get
        End Property

        Public Overrides Property Position() As Long
            Get
                If IsClosed Then
                    Throw New InvalidOperationException()
                End If

                FlushWriteBuffer()

                If _positionChanged Then
                    CalculatePosition()
                End If
                Return _position
            End Get
            Set(value As Long)
                If IsClosed Then
                    Throw New InvalidOperationException()
                End If

                ' Reading Position here also flushes the write buffer, so pending bytes are stored
                ' at the old position before the position moves.
                If value = Position Then
                    Return
                End If

                If value < 0 Then
                    Throw New ArgumentOutOfRangeException()
                End If

                ' Seeking to exactly Length is allowed, so later writes append.
                If value > Length Then
                    Throw New ArgumentOutOfRangeException()
                End If

                ' Splits the offset into chunk index and in-chunk offset: with a chunk size of
                ' 1000, position 2500 gives chunk 2, offset 500; position 2000 gives chunk 2,
                ' offset 0, which may be one past the last chunk and is handled by
                ' PrepareChunkForWrite.
                If ChunkSize <> 0 Then
                    CurrentChunkIndex = CInt(System.Math.Floor(CDec(value \ ChunkSize)))
                    PositionInChunk = CInt(value Mod ChunkSize)
                Else
                    CurrentChunkIndex = 0
                    PositionInChunk = 0
                End If
            End Set
        End Property

        Public Overrides Function Seek(offset As Long, loc As SeekOrigin) As Long
            If IsClosed Then
                Throw New InvalidOperationException()
            End If

            Dim adr As Long

            Select Case loc

                ' Each case works out the absolute target and lets the Position setter check its
                ' range.
                Case SeekOrigin.Current
                    adr = Position + offset
                    Exit Select

                Case SeekOrigin.Begin
                    adr = offset
                    Exit Select

                Case SeekOrigin.End
                    adr = Length + offset
                    Exit Select

                ' Any other origin leaves adr at zero, so the stream moves to the start.
                Case Else
                    Exit Select
            End Select

            If adr <> Position Then
                Position = adr
            End If

            Return Position
        End Function

        Public Overrides Sub SetLength(value As Long)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' Dropping the chunk list frees the data; later calls that check IsClosed throw
        ''' InvalidOperationException.
        ''' </summary>
        Public Overrides Sub Close()
            _isClosed = True
            _chunks = Nothing
        End Sub

        ''' <summary>
        ''' Buffered bytes reach the chunks only through FlushWriteBuffer, which the read, length
        ''' and position members call themselves.
        ''' </summary>
        Public Overrides Sub Flush()

            ' noop
        End Sub

        Public Overrides Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
            If IsClosed Then
                Throw New InvalidOperationException()
            End If

            FlushWriteBuffer()

            If ChunkCount = 0 Then
                ' An empty stream returns 0, the end-of-stream result.
                Return 0
            End If

            ' Clamping to the remaining bytes keeps the loop from reading past the filled part of
            ' the last chunk.
            Dim remaining As Long = Length - Position
            If count > remaining Then
                count = CInt(remaining)
            End If

            Dim ret As Integer = 0

            ' number of bytes to read from the current chunk
            Dim readAmount As Integer

            ' number of bytes left in the current chunk
            Dim unreadAmount As Integer

            ' Copies chunk by chunk: with a chunk size of 1000, position 1990 and count 30, it
            ' takes 10 bytes from chunk 1, then moves to chunk 2 and takes 20.
            While count > 0

                ' move on to the next chunk when the current one is fully read
                If PositionInChunk = ChunkSize Then
                    CurrentChunkIndex = CurrentChunkIndex + 1
                    PositionInChunk = 0
                End If

                unreadAmount = ChunkSize - PositionInChunk

                readAmount = count
                If readAmount > unreadAmount Then
                    readAmount = unreadAmount
                End If

                Array.ConstrainedCopy(_chunks(CurrentChunkIndex), PositionInChunk, buffer, offset, readAmount)

                offset += readAmount

                count -= readAmount

                PositionInChunk = PositionInChunk + readAmount

                ret = ret + readAmount

            End While

            Return ret

        End Function

        Public Overrides Function ReadByte() As Integer
            If IsClosed Then
                Throw New InvalidOperationException()
            End If

            FlushWriteBuffer()

            If ChunkCount = 0 Then
                Return -1
            End If

            ' At the end this returns -1; otherwise it returns the byte as a value from 0 to 255.
            If Position >= Length Then
                Return -1
            End If

            ' An offset equal to the chunk size means the current chunk is used up, so reading
            ' continues at the start of the next one.
            If PositionInChunk = ChunkSize Then
                CurrentChunkIndex = CurrentChunkIndex + 1
                PositionInChunk = 0
            End If
            PositionInChunk = PositionInChunk + 1

            Return _chunks(CurrentChunkIndex)(PositionInChunk - 1)
        End Function

        Public Overrides Sub Write(buffer As Byte(), offset As Integer, count As Integer)
            If IsClosed Then
                Throw New InvalidOperationException()
            End If

            ' When the data does not fit in the rest of the buffer, the pending bytes are flushed
            ' first so the order holds, then the new data goes straight into the chunks: with 8000
            ' bytes pending and count 500, the 8000 are flushed and the 500 written directly.
            If _writeBufferSize < _writeBufferPosition + count Then
                FlushWriteBuffer()
                WritePrimitive(buffer, offset, count)
            Else
                Array.ConstrainedCopy(buffer, offset, _writeBuffer, _writeBufferPosition, count)
                _writeBufferPosition = _writeBufferPosition + count
            End If
        End Sub

        Public Overrides Sub WriteByte(value As Byte)
            If IsClosed Then
                Throw New InvalidOperationException()
            End If

            ' Makes room for one byte, flushing if the buffer is full.
            AdjustSize(1)
            _oneByte(0) = value
            Array.ConstrainedCopy(_oneByte, 0, _writeBuffer, _writeBufferPosition, 1)
            _writeBufferPosition = _writeBufferPosition + 1
        End Sub

        Public Function ToArray() As Byte()
            ' Reading Length flushes pending writes before the result array is sized.
            Dim result As Byte() = New Byte(CInt(Length) - 1) {}

            If ChunkCount > 0 Then
                Dim copySize As Integer
                Dim i As Integer = 0
                For Each chunk As Byte() In _chunks
                    ' Only the last chunk is partly filled, so it alone copies LastChunkLength
                    ' bytes; chunk i lands at offset i * ChunkSize.
                    If i = ChunkCount - 1 Then
                        copySize = LastChunkLength
                    Else
                        copySize = ChunkSize
                    End If
                    Array.ConstrainedCopy(chunk, 0, result, i * ChunkSize, copySize)
                    i += 1
                Next
            End If

            Return result
        End Function

        ' Returns the smallest chunk size below 84000 bytes that splits the given size into equal chunks.
        Friend Shared Function CalculateChunkSize(size As Integer) As Integer
            Dim divisor As Integer

            Dim maxSize As Integer = ChunkedMemoryStreamWriterBase.LOH_LIMIT

            ' Raises the divisor until each equal share falls below the limit: if the limit is
            ' 84000, size 250000 tries 250000, then 125000, then 83334, which is returned. Zero
            ' gives 0; a negative size leaves the loop at once and comes back unchanged.
            If size <> 0 Then
                divisor = 1
                While System.Math.Ceiling(size / divisor) >= maxSize
                    divisor += 1
                End While
                Return CInt(System.Math.Ceiling(size / divisor))
            End If

            Return 0
        End Function

        #Region "Implementaton detail"


        Friend Function GetChunkCount() As Integer
            ' Flushing first makes pending writes count toward the chunk count.
            FlushWriteBuffer()
            Return _chunkCount
        End Function

        Friend Function GetChunk(index As Integer) As Byte()
            FlushWriteBuffer()

            ' A chunk other than the last is returned as the stored array itself, so changes to it
            ' change the stream.
            If index <> LastChunkIndex Then
                Return _chunks(index)
            End If

            ' The last chunk is copied and trimmed to its filled length so that unused trailing
            ' bytes are not returned.
            Dim result As Byte() = New Byte(LastChunkLength - 1) {}
            Array.ConstrainedCopy(_chunks(index), 0, result, 0, LastChunkLength)

            Return result
        End Function

        #End Region

        Private Sub WritePrimitive(buffer As Byte(), offset As Integer, count As Integer)
            Dim leftToCopy As Integer, unusedChunkSize As Integer

            If IsClosed Then
                Throw New InvalidOperationException()
            End If

            ' Writes at the current position and overwrites existing bytes; each pass fills as
            ' much of the current chunk as is left and then moves on.
            While count > 0
                ' Makes sure the current chunk exists and has room before copying.
                PrepareChunkForWrite()

                unusedChunkSize = ChunkSize - PositionInChunk
                leftToCopy = If(unusedChunkSize < count, unusedChunkSize, count)
                Array.ConstrainedCopy(buffer, offset, _chunks(CurrentChunkIndex), PositionInChunk, leftToCopy)

                offset += leftToCopy

                count -= leftToCopy

                PositionInChunk = PositionInChunk + leftToCopy

                ' Length grows only when the write goes past the old end of the last chunk;
                ' overwrites in earlier chunks leave it unchanged.
                UpdateLastChunkLength()
            End While
        End Sub

        Private Property CurrentChunkIndex() As Integer
            Get
                Return _currentChunkIndex
            End Get
            Set(value As Integer)
                ' The stale flag is set only on a real change, so setting the same value does not
                ' force a recomputation.
                If _currentChunkIndex <> value Then
                    _currentChunkIndex = value
                    _positionChanged = True
                End If
            End Set
        End Property

        Private ReadOnly Property LastChunkIndex() As Integer
            Get
                Return _chunkCount - 1
            End Get
        End Property

        Private Property ChunkCount() As Integer
            Get
                Return _chunkCount
            End Get
            Set(value As Integer)
                ' Any change to the chunk count makes the cached length stale.
                _chunkCount = value
                _lengthChanged = True
            End Set
        End Property

        Private Property PositionInChunk() As Integer
            Get
                Return _positionInChunk
            End Get
            Set(value As Integer)
                If _positionInChunk <> value Then
                    _positionInChunk = value
                    _positionChanged = True
                End If
            End Set
        End Property

        Private Property LastChunkLength() As Integer
            Get
                Return _lastChunkLength
            End Get
            Set(value As Integer)
                _lastChunkLength = value
                _lengthChanged = True
            End Set
        End Property

        Private Sub CalculateLength()
            If ChunkCount <> 0 Then
                ' With a chunk size of 1000, 3 chunks and 200 bytes in the last, the length is 2 *
                ' 1000 + 200 = 2200.
                _length = (ChunkCount - 1) * ChunkSize + LastChunkLength
            Else
                _length = 0
            End If
            _lengthChanged = False
        End Sub

        Private Sub CalculatePosition()
            If ChunkCount <> 0 Then
                ' With no chunks the position is always 0, whatever the index fields hold.
                _position = CurrentChunkIndex * ChunkSize + PositionInChunk
            Else
                _position = 0
            End If
            _positionChanged = False
        End Sub

        Private Sub PrepareChunkForWrite()
            ' Three cases: an empty stream gets its first chunk; a used-up chunk either gets a new
            ' last chunk or moves to the next existing one; a position set to one past the last
            ' chunk, offset 0 (a seek to the end of a full final chunk), gets a new chunk.
            If ChunkCount = 0 Then
                AddFirstChunk()
            ElseIf PositionInChunk = ChunkSize Then
                If CurrentChunkIndex = LastChunkIndex Then
                    AddChunk()
                Else
                    CurrentChunkIndex = CurrentChunkIndex + 1
                    PositionInChunk = 0
                End If
            ElseIf CurrentChunkIndex = ChunkCount AndAlso PositionInChunk = 0 Then
                AddChunk()
            End If
        End Sub

        Private Sub AddFirstChunk()
            Dim chunk As Byte() = New Byte(ChunkSize - 1) {}
            _chunks.Add(chunk)
            ChunkCount = 1
            CurrentChunkIndex = 0
            PositionInChunk = 0
            LastChunkLength = 0
        End Sub

        Private Sub AddChunk()
            Dim chunk As Byte() = New Byte(ChunkSize - 1) {}
            _chunks.Add(chunk)
            ' The new chunk becomes the current one, starting at offset 0 with nothing filled yet.
            ChunkCount = ChunkCount + 1
            CurrentChunkIndex = LastChunkIndex
            PositionInChunk = 0
            LastChunkLength = 0
        End Sub

        Private Sub UpdateLastChunkLength()
            ' Only a write into the last chunk that goes past its old filled end can extend the
            ' stream.
            If CurrentChunkIndex = LastChunkIndex AndAlso PositionInChunk > LastChunkLength Then
                LastChunkLength = PositionInChunk
            End If
        End Sub

        Private Sub AdjustSize(size As Integer)
            ' Flushes when the next value of the given size would overflow the 8192-byte buffer,
            ' so the typed writes can copy straight into it afterward.
            If _writeBufferPosition + size > _writeBufferSize Then
                FlushWriteBuffer()
            End If
        End Sub

        Private Sub FlushWriteBuffer()
            Dim toWrite As Integer

            If _writeBufferPosition > 0 Then
                ' The pending count is cleared before the copy so that the same bytes are never
                ' written twice.
                toWrite = _writeBufferPosition
                _writeBufferPosition = 0
                WritePrimitive(_writeBuffer, 0, toWrite)
            End If
        End Sub

        '-----------------------------------------------------------------------------
        Public Sub WriteBoolean(item As Boolean)
            AdjustSize(1)
            ' BitConverter turns a Boolean into a single byte, 1 for True and 0 for False.
            _writeBuffer(_writeBufferPosition) = BitConverter.GetBytes(item)(0)
            _writeBufferPosition = _writeBufferPosition + 1
        End Sub

        Public Function ReadBoolean() As Boolean
            FlushWriteBuffer()
            ' An empty stream reads as False; otherwise any nonzero byte reads as True.
            If ChunkCount = 0 Then
                Return False
            End If

            If PositionInChunk = ChunkSize Then
                CurrentChunkIndex = CurrentChunkIndex + 1
                PositionInChunk = 0
            End If
            PositionInChunk = PositionInChunk + 1

            Return _chunks(CurrentChunkIndex)(PositionInChunk - 1) <> 0
        End Function


        '-------------------------------------------------------------------------------------
        Public Sub WriteInt16(item As Int16)
            AdjustSize(2)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, _writeBuffer, _writeBufferPosition, 2)
            _writeBufferPosition = _writeBufferPosition + 2
        End Sub

        '-------------------------------------------------------------------------------------
        Public Function ReadInt16() As Int16
            FlushWriteBuffer()
            ' Moves to the next chunk if the current one is used up.
            If PositionInChunk = ChunkSize Then
                CurrentChunkIndex = CurrentChunkIndex + 1
                PositionInChunk = 0
            End If

            ' A value that would cross a chunk boundary goes through Read, which copies across
            ' chunks; otherwise it is decoded in place from the chunk array.
            If ChunkSize - PositionInChunk < 2 Then
                Dim rint As Byte() = New Byte(1) {}
                Read(rint, 0, 2)
                Return BitConverter.ToInt16(rint, 0)
            End If

            PositionInChunk = PositionInChunk + 2
            Return BitConverter.ToInt16(_chunks(CurrentChunkIndex), PositionInChunk - 2)
        End Function

        '-------------------------------------------------------------------------------------
        Public Sub WriteInt32(item As Int32)
            ' BitConverter uses the machine's byte order on both write and read, so the typed
            ' values round-trip on the same kind of machine.
            AdjustSize(4)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, _writeBuffer, _writeBufferPosition, 4)
            _writeBufferPosition = _writeBufferPosition + 4
        End Sub

        '-------------------------------------------------------------------------------------
        Public Function ReadInt32() As Int32
            FlushWriteBuffer()
            If PositionInChunk = ChunkSize Then
                CurrentChunkIndex = CurrentChunkIndex + 1
                PositionInChunk = 0
            End If

            ' With a chunk size of 1000 and offset 998, only 2 bytes are left, fewer than 4, so
            ' the value is put together by Read from two chunks.
            If ChunkSize - PositionInChunk < 4 Then
                Dim rint As Byte() = New Byte(3) {}
                Read(rint, 0, 4)
                Return BitConverter.ToInt32(rint, 0)
            End If

            PositionInChunk = PositionInChunk + 4
            Return BitConverter.ToInt32(_chunks(CurrentChunkIndex), PositionInChunk - 4)
        End Function

        '-------------------------------------------------------------------------------------
        Public Sub WriteSingle(item As Single)
            AdjustSize(4)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, _writeBuffer, _writeBufferPosition, 4)
            _writeBufferPosition = _writeBufferPosition + 4
        End Sub

        '-------------------------------------------------------------------------------------
        Public Function ReadSingle() As Single
            FlushWriteBuffer()
            If PositionInChunk = ChunkSize Then
                CurrentChunkIndex = CurrentChunkIndex + 1
                PositionInChunk = 0
            End If

            ' Same boundary check as ReadInt32: a Single split across two chunks is read through
            ' Read.
            If ChunkSize - PositionInChunk < 4 Then
                Dim singleArray As Byte() = New Byte(3) {}
                Read(singleArray, 0, 4)
                Return BitConverter.ToSingle(singleArray, 0)
            End If

            PositionInChunk = PositionInChunk + 4
            Return BitConverter.ToSingle(_chunks(CurrentChunkIndex), PositionInChunk - 4)
        End Function

        '-------------------------------------------------------------------------------------
        Public Sub WriteInt64(item As Int64)
            AdjustSize(8)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, _writeBuffer, _writeBufferPosition, 8)
            _writeBufferPosition = _writeBufferPosition + 8
        End Sub

        '-------------------------------------------------------------------------------------
        Public Function ReadInt64() As Int64
            FlushWriteBuffer()
            If PositionInChunk = ChunkSize Then
                CurrentChunkIndex = CurrentChunkIndex + 1
                PositionInChunk = 0
            End If

            ' Needs 8 contiguous bytes in the current chunk to decode in place; otherwise Read
            ' joins the pieces.
            If ChunkSize - PositionInChunk < 8 Then
                Dim int64Array As Byte() = New Byte(7) {}
                Read(int64Array, 0, 8)
                Return BitConverter.ToInt64(int64Array, 0)
            End If

            PositionInChunk = PositionInChunk + 8
            Return BitConverter.ToInt64(_chunks(CurrentChunkIndex), PositionInChunk - 8)
        End Function

        '-------------------------------------------------------------------------------------
        Public Sub WriteDouble(item As Double)
            AdjustSize(8)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, _writeBuffer, _writeBufferPosition, 8)
            _writeBufferPosition = _writeBufferPosition + 8
        End Sub

        '-------------------------------------------------------------------------------------
        Public Function ReadDouble() As Double
            FlushWriteBuffer()
            If PositionInChunk = ChunkSize Then
                CurrentChunkIndex = CurrentChunkIndex + 1
                PositionInChunk = 0
            End If

            ' Same boundary check as ReadInt64, for an 8-byte Double.
            If ChunkSize - PositionInChunk < 8 Then
                Dim doubleArray As Byte() = New Byte(7) {}
                Read(doubleArray, 0, 8)
                Return BitConverter.ToDouble(doubleArray, 0)
            End If

            PositionInChunk = PositionInChunk + 8
            Return BitConverter.ToDouble(_chunks(CurrentChunkIndex), PositionInChunk - 8)
        End Function

        '-------------------------------------------------------------------------------------
        Public Sub WriteString(item As String)
            ' Stores the raw UTF-16 code units, two bytes per char with no length prefix, so a
            ' reader must know the length in advance.
            Dim byteCount As Integer = item.Length * 2
            Dim bytes As Byte() = New Byte(byteCount - 1) {}

            ' Strings longer than the buffer, such as 5000 chars (10000 bytes), go through Write,
            ' which flushes and writes straight into the chunks; shorter ones are copied into the
            ' buffer after AdjustSize makes room.
            If byteCount > _writeBufferSize Then
                Buffer.BlockCopy(item.ToCharArray(), 0, bytes, 0, bytes.Length)
                Write(bytes, 0, bytes.Length)
            Else
                AdjustSize(byteCount)
                Buffer.BlockCopy(item.ToCharArray(), 0, bytes, 0, bytes.Length)
                Array.ConstrainedCopy(bytes, 0, _writeBuffer, _writeBufferPosition, byteCount)
                _writeBufferPosition = _writeBufferPosition + byteCount
            End If
        End Sub
    End Class

End Namespace
