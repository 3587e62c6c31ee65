Imports System.IO

Namespace Serialization
    ''' <summary>
    ''' Abstract base class for our own simple 'BinaryWriter'-modeled sequential writer that writes chunks
    ''' It enables to write big amounts of data efficiently to stream without using locations larger than 85.000 bytes
    ''' avoiding big memory chunks allocated on LOH.
    ''' </summary>
    ''' <remarks>
    ''' Implementation details are divided between several classes to avoid unnecessary branching of code
    ''' while conserving the code simplicity.
    ''' While class fields are kept in the base class, implementations are split between different derived classes:
    ''' * ChunkedMemoryStreamWriterSmall:
    '''         For streams that would total less than 85,000 bytes.
    '''         Smallest possible writes - the byte buffer is exactly the of the length required - no need to check if it is exceeded.
    ''' * ChunkedMemoryStreamWriterLarge:
    '''         For longer streams - will automatically split data to 85,000 byte chunks and will do the array copy operation to use a greater byte buffer.
    '''         The split mechanism is implemented so that the most of BinaryReader commpliant operations like WriteBoolean, WriteInt32 etc. 
    '''         would be processed by ONE Flush() test.
    ''' </remarks>
    <Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
    Public MustInherit Class ChunkedMemoryStreamWriterBase
        Implements IDisposable


#Region "Class Fields"
        Public Const LOH_LIMIT As Integer = 84000       'offset by 1000 from the real 85.000, so there wont be actual chunks near 85.000 bytes
        Protected Stream As Stream
        Protected Buffer() As Byte
        Protected BufferSize As Integer
        Protected BufferPointer As Integer
        Private disposedValue As Boolean
#End Region

        Public Sub New(ByVal stream As Stream, ByVal length As Integer)
            If length > LOH_LIMIT Then
                BufferSize = LOH_LIMIT
            Else
                BufferSize = length
            End If
            ' VB takes the upper bound here, so the array holds BufferSize + 1 bytes; for example,
            ' a length of 5000 gives 5001.
            Buffer = New Byte(BufferSize) {}
            BufferPointer = 0
            Me.Stream = stream
        End Sub

        ''' <summary>
        ''' The expected total length picks the writer. For example, 100000 gets the large writer
        ''' with an 84000-byte buffer, while 84000 or less gets the small one sized to the length.
        ''' </summary>
        Public Shared Function GetWriter(ByVal stream As Stream, ByVal length As Integer) As ChunkedMemoryStreamWriterBase
            If length > ChunkedMemoryStreamWriterBase.LOH_LIMIT Then
                Return New ChunkedMemoryStreamWriterLarge(stream, length)
            End If
            Return New ChunkedMemoryStreamWriterSmall(stream, length)
        End Function

#Region "Optimized Write Method Signatures"
        Public MustOverride Sub WriteBoolean(ByVal item As Boolean)
        Public MustOverride Sub WriteInt16(ByVal item As Int16)
        Public MustOverride Sub WriteInt32(ByVal item As Int32)
        Public MustOverride Sub WriteInt64(ByVal item As Int64)
        Public MustOverride Sub WriteSingle(ByVal item As Single)
        Public MustOverride Sub WriteDouble(ByVal item As Double)
#End Region

        ''' <summary>
        ''' The writers never push to the stream on their own, except the large one when its buffer
        ''' is full. Callers must call Flush after the last write, because Dispose does not. An
        ''' empty buffer is skipped, so no zero-length writes are made.
        ''' </summary>
        Public Sub Flush()
            If BufferPointer > 0 Then
                Stream.Write(Buffer, 0, BufferPointer)
                ' The pointer is reset only after a successful write, so if Stream.Write throws,
                ' the buffered bytes are kept.
                BufferPointer = 0
            End If
        End Sub

        ''' <summary>
        ''' This only drops references. The stream is neither flushed nor closed, and stays owned by
        ''' the caller.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    Stream = Nothing
                    Buffer = Nothing
                End If
            End If
            ' This is set on every call, so a second Dispose does nothing.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class


End Namespace
