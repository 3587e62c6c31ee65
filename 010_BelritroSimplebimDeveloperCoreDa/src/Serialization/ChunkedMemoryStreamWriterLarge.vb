' Buffers primitive values as BitConverter bytes in the base class's array and passes full chunks
' to the stream. The array is capped at 84000 bytes. Each Write method first makes room, flushing
' when needed, then copies its bytes at BufferPointer and advances it. Bytes left in the buffer
' reach the stream only through Flush, because Dispose does not write them.
Namespace Serialization
	''' <summary>
	''' ChunkedMemoryStream writer to avoid dotNET memory segmentation on large objects
	''' </summary>
	<Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
	Public Class ChunkedMemoryStreamWriterLarge
		Inherits ChunkedMemoryStreamWriterBase

		Friend Sub New(ByVal stream As System.IO.Stream, ByVal length As Integer)
			MyBase.New(stream, length)
		End Sub

		''' <summary>
		''' Flushes when the value would pass BufferSize. For example, at pointer 83998 of 84000, a
		''' 4-byte write flushes 83998 bytes and then lands at index 0.
		''' </summary>
		Private Sub CheckForOverflow(ByVal len As Integer)
			If BufferPointer + len > BufferSize Then Flush()
		End Sub

		Public Overrides Sub WriteBoolean(ByVal item As Boolean)
			CheckForOverflow(1)
			Buffer(BufferPointer) = BitConverter.GetBytes(item)(0)
			BufferPointer += 1
		End Sub

		Public Overrides Sub WriteInt16(ByVal item As Int16)
			CheckForOverflow(2)
			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 2)
			BufferPointer += 2
		End Sub

		Public Overrides Sub WriteInt32(ByVal item As Int32)
			CheckForOverflow(4)
			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 4)
			BufferPointer += 4
		End Sub

		Public Overrides Sub WriteInt64(ByVal item As Int64)
			CheckForOverflow(8)
			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 8)
			BufferPointer += 8
		End Sub

		Public Overrides Sub WriteSingle(ByVal item As Single)
			CheckForOverflow(4)
			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 4)
			BufferPointer += 4
		End Sub

		Public Overrides Sub WriteDouble(ByVal item As Double)
			CheckForOverflow(8)
			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 8)
			BufferPointer += 8
		End Sub
	End Class
End Namespace
