Imports System.IO

Namespace Serialization
    ''' <summary>
    ''' Writer for larger streams than 85.000 bytes.
    ''' Will produce smaller chunks and copy them to the main stream if a single chunk size would exceed the 85.000 limit.
    ''' </summary>
    <Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
    Public Class ChunkedMemoryStreamWriterLarge
        Inherits ChunkedMemoryStreamWriterBase

        Friend Sub New(ByVal stream As Stream, ByVal length As Integer)
            MyBase.New(stream, length)
        End Sub

        ''' <summary>
        ''' The buffer is flushed only when the next value would not fit. For example, with
        ''' BufferSize 84000 and the pointer at 83998, a 4-byte write needs 84002, so the buffer is
        ''' flushed and the value lands at 0. Values are at most 8 bytes, so one flush always makes
        ''' room.
        ''' </summary>
        Private Sub CheckExceeded(ByVal bytesToCome As Integer)
            If BufferPointer + bytesToCome > BufferSize Then
                Flush()
            End If
        End Sub

#Region "Optimized Write Method Implementations - Large Stream"
        ''' <summary>
        ''' Override that will ensure the precondition that there is at least 1 byte left in all cases
        ''' </summary>
        ''' <param name="item">Input value to be written</param>
        Public Overrides Sub WriteBoolean(ByVal item As Boolean)
            CheckExceeded(1)
            ' BitConverter gives a single byte for a Boolean: 1 for True, 0 for False.
            Buffer(BufferPointer) = BitConverter.GetBytes(item)(0)
            BufferPointer += 1
        End Sub
        Public Overrides Sub WriteInt16(ByVal item As Short)
            CheckExceeded(2)
            ' BitConverter uses the machine's byte order, so the output is read back correctly
            ' only with the same endianness.
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 2)
            BufferPointer += 2
        End Sub
        Public Overrides Sub WriteInt32(ByVal item As Integer)
            CheckExceeded(4)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 4)
            BufferPointer += 4
        End Sub
        Public Overrides Sub WriteInt64(ByVal item As Long)
            CheckExceeded(8)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 8)
            BufferPointer += 8
        End Sub
        Public Overrides Sub WriteSingle(ByVal item As Single)
            CheckExceeded(4)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 4)
            BufferPointer += 4
        End Sub
        Public Overrides Sub WriteDouble(ByVal item As Double)
            CheckExceeded(8)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 8)
            BufferPointer += 8
        End Sub
#End Region

    End Class

End Namespace
