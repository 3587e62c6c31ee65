Imports System.IO

Namespace Serialization

	''' <summary>
	''' ChunkedMemoryStream writer to avoid dotNET memory segmentation on large objects
	''' </summary>
	<Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
	Public MustInherit Class ChunkedMemoryStreamWriterBase
		Implements IDisposable

		''' <summary>
		''' Stays below the runtime's 85,000-byte large object threshold, so the buffer is never a
		''' large object.
		''' </summary>
		Public Const LOH_LIMIT As Integer = 84000

		Protected Stream As Stream
		Protected Buffer As Byte()
		Protected BufferSize As Integer
		Protected BufferPointer As Integer

		Private disposedValue As Boolean ' To detect redundant calls

		Public Sub New(ByVal stream As System.IO.Stream, ByVal length As Integer)
			If length <= LOH_LIMIT Then
				BufferSize = length
			Else
				BufferSize = LOH_LIMIT
			End If

			Me.Stream = stream
			' VB takes the upper bound here, so this allocates BufferSize + 1 bytes, e.g. 84,001
			' when capped.
			Me.Buffer = New Byte(BufferSize) {}
			Me.BufferPointer = 0
		End Sub
		''' <summary>
		''' Get the right writer for ChunkedStream. Use better performing Small writer for small streams
		''' </summary>
		''' <returns>the right writer</returns>
		Public Shared Function GetWriter(ByVal stream As Stream, ByVal length As Integer) As ChunkedMemoryStreamWriterBase
			' The small writer never checks for overflow, so it only gets streams whose whole
			' length fits in one buffer.
			If length <= LOH_LIMIT Then
				Return New ChunkedMemoryStreamWriterSmall(stream, length)
			Else
				Return New ChunkedMemoryStreamWriterLarge(stream, length)
			End If
		End Function


		Public MustOverride Sub WriteBoolean(ByVal item As Boolean)
		Public MustOverride Sub WriteInt16(ByVal item As Int16)
		Public MustOverride Sub WriteInt32(ByVal item As Int32)
		Public MustOverride Sub WriteInt64(ByVal item As Int64)
		Public MustOverride Sub WriteSingle(ByVal item As Single)
		Public MustOverride Sub WriteDouble(ByVal item As Double)

		''' <summary>
		''' Flush the ChunkedStream
		''' </summary>
		Public Sub Flush()
			' An empty buffer writes nothing. Resetting the pointer lets the same buffer hold the
			' next chunk.
			If BufferPointer > 0 Then
				Stream.Write(Buffer, 0, BufferPointer)
				BufferPointer = 0
			End If
		End Sub

		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposedValue Then
				If disposing Then
					' This only drops references. The stream is neither flushed nor closed, so
					' call Flush before Dispose or buffered bytes are never written.
					Stream = Nothing
					Buffer = Nothing
				End If
			End If
			Me.disposedValue = True
		End Sub

#Region "IDisposable Support"
		' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
		Public Sub Dispose() Implements IDisposable.Dispose
			Me.Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region
	End Class
End Namespace
