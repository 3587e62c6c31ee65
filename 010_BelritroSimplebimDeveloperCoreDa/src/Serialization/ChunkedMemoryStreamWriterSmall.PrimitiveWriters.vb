Imports System.IO

Namespace Serialization
    ''' <summary>
    ''' Writer for small data that can be written once without having to check the data size.
    ''' 
    ''' </summary>
    <Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
    Public Class ChunkedMemoryStreamWriterSmall
        Inherits ChunkedMemoryStreamWriterBase

        ''' <summary>
        ''' Only GetWriter creates this writer, for lengths up to LOH_LIMIT, so the buffer holds the
        ''' whole output at once.
        ''' </summary>
        Friend Sub New(ByVal stream As Stream, ByVal length As Integer)
            MyBase.New(stream, length)
        End Sub

        ''' <summary>
        '''                                           Overrides that will not check for the overflow, because they know that they will never exceed the bounds set by the ChunkedMemoryStreamWriterBase constructor.
        ''' </summary>
        Public Overrides Sub WriteBoolean(ByVal item As Boolean)
            ' There is no bounds check. Writing more in total than the buffer holds fails with an
            ' exception. Nothing reaches the stream until Flush is called.
            Buffer(BufferPointer) = BitConverter.GetBytes(item)(0)
            BufferPointer += 1
        End Sub
        Public Overrides Sub WriteInt16(ByVal item As Short)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 2)
            BufferPointer += 2
        End Sub
        Public Overrides Sub WriteInt32(ByVal item As Integer)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 4)
            BufferPointer += 4
        End Sub
        Public Overrides Sub WriteInt64(ByVal item As Long)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 8)
            BufferPointer += 8
        End Sub
        Public Overrides Sub WriteSingle(ByVal item As Single)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 4)
            BufferPointer += 4
        End Sub
        Public Overrides Sub WriteDouble(ByVal item As Double)
            Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 8)
            BufferPointer += 8
        End Sub

    End Class
End Namespace
