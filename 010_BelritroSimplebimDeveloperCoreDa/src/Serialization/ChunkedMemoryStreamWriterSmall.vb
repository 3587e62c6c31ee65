' Writes primitive values as BitConverter bytes into the base class's buffer and never checks for
' room. GetWriter picks this writer only when the expected length is at most 84000, so the buffer
' has length plus one bytes. All writes must fit in that space, and Flush then sends them to the
' stream in one call.
Namespace Serialization
	''' <summary>
	''' ChunkedMemoryStream writer to avoid dotNET memory segmentation on large objects
	''' </summary>
	<Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
	Partial Public Class ChunkedMemoryStreamWriterSmall
		Inherits ChunkedMemoryStreamWriterBase

		''' <summary>
		''' A Boolean converts to a single byte, so only the first element of GetBytes is needed.
		''' </summary>
		Public Overrides Sub WriteBoolean(ByVal item As Boolean)
			Buffer(BufferPointer) = BitConverter.GetBytes(item)(0)
			BufferPointer += 1
		End Sub

		Public Overrides Sub WriteInt16(ByVal item As Int16)
			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 2)
			BufferPointer += 2
		End Sub

		Public Overrides Sub WriteInt32(ByVal item As Int32)
			Array.ConstrainedCopy(BitConverter.GetBytes(item), 0, Buffer, BufferPointer, 4)
			BufferPointer += 4
		End Sub

		Public Overrides Sub WriteInt64(ByVal item As Int64)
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
