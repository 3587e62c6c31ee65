' Holds byte data either as one contiguous array or as a list of chunks, and writes it out as a
' length prefix followed by the raw bytes. ChunkedByteArray takes its chunks from a
' ChunkedMemoryStream, or reads them back from a StreamSectionReader. When reading, it
' recalculates the chunk size from the total byte count. GetStream turns the chunks back into a
' new ChunkedMemoryStream.
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Collections

    Partial Public Class ContiguousByteArray

#Region "Constructors"



#End Region

#Region "Properties"


#End Region

#Region "Methods"

        ''' <summary>
        ''' Lengths are compared first, so the byte loop can index both arrays over the same range.
        ''' The first differing byte ends the comparison.
        ''' </summary>
        Public Function Equals(ByVal other As ContiguousByteArray) As Boolean
            If Me.Length <> other.Length Then
                Return False
            End If

            For i As Integer = 0 To Me.Length - 1
                If Not Me._Bytes(i) = other._Bytes(i) Then
                    Return False
                End If
            Next

            Return True
        End Function


        Friend Sub Write(ByVal writer As StreamSectionWriter)

            ' array length
            writer.Write(Me.Length)

            ' array
            writer.Write(_Bytes)
        End Sub

        ''' <summary>
        ''' BitConverter.GetBytes on an Integer always yields four bytes in the platform's byte
        ''' order, hence the fixed count of 4.
        ''' </summary>
        Friend Sub Write(ByVal stream As Stream)
            ' length
            stream.Write(BitConverter.GetBytes(Me.Length), 0, 4)

            ' array
            stream.Write(_Bytes, 0, _Bytes.Count())
        End Sub

#End Region

    End Class

    <Obsolete("This class in no longer needed because .NET4.6 solves the LOH fragmentation problem")>
    Public Class ChunkedByteArray

#Region "Constructors"

        '''<summary>
        ''' Converts the ChunkedMemoryStream to a ChunkedByteArray
        '''</summary>
        Public Sub New(ByVal stream As ChunkedMemoryStream)
            ' chunksize
            chunksize = stream.ChunkSize

            ' array
            byteArray = New List(Of Byte())(stream.GetChunkCount())
            ' Chunks are added in index order, so concatenating them in list order gives back the
            ' stream's contents.
            For i As Integer = 0 To stream.GetChunkCount() - 1
                byteArray.Add(stream.GetChunk(i))
            Next
        End Sub

        '''<summary>
        ''' Constructs a ChunkedByteArray from a StreamSectionReader
        '''</summary>
        Public Sub New(ByVal reader As StreamSectionReader)
            ' the total byte count
            Dim totalByteCount As Integer = reader.ReadInt32()

            ' the size of a chunk
            Dim bytesPerChunk As Integer = ChunkedMemoryStream.CalculateChunkSize(totalByteCount)

            ' the number of chunks
            Dim chunkCount As Integer = CInt(System.Math.Ceiling(totalByteCount / bytesPerChunk))

            ' bytearray
            byteArray = New List(Of Byte())(chunkCount)
            ' VB's "/" divides as floating point, so Ceiling rounds up a partial last chunk. For
            ' example, 10 bytes with a chunk size of 4 gives 3 chunks: reads of 4 and 4, then 10 -
            ' 2*4 = 2. With a zero total and a nonzero chunk size, no chunks are read.
            For i As Integer = 0 To chunkCount - 1
                If i <> chunkCount - 1 Then
                    byteArray.Add(reader.ReadBytes(bytesPerChunk))
                Else
                    byteArray.Add(reader.ReadBytes(totalByteCount - i * bytesPerChunk))
                End If
            Next
        End Sub

#End Region

#Region "Fields"

        ''' <summary>
        ''' Only the stream constructor assigns chunksize. An instance built from a reader keeps the
        ''' default 0, which Equals and GetStream then use.
        ''' </summary>
        Dim chunksize As Integer
        Dim byteArray As List(Of Byte())

#End Region

#Region "Properties"

        '''<summary>
        ''' Returns the length of the byte array
        '''</summary>
        Public ReadOnly Property Length As Integer
            Get
                ' The length is recomputed on every access by summing the chunk lengths.
                Dim totalLength As Integer = 0
                For i As Integer = 0 To Me.byteArray.Count - 1
                    totalLength += byteArray(i).Length
                Next

                Return totalLength
            End Get
        End Property

#End Region

#Region "Methods"

        '''<summary>
        ''' Checks whether two ChunkedByteArray are equal
        '''</summary>
        Public Function Equals(ByVal other As ChunkedByteArray) As Boolean
            ' Chunk size and chunk count must both match before chunks are compared pairwise. The
            ' same bytes split into different chunks therefore compare unequal.
            If Me.chunksize <> other.chunksize Then
                Return False
            End If

            If Me.byteArray.Count <> other.byteArray.Count Then
                Return False
            End If

            For i As Integer = 0 To Me.byteArray.Count - 1
                If Not Me.byteArray(i).SequenceEqual(other.byteArray(i)) Then
                    Return False
                End If
            Next

            Return True
        End Function

        '''<summary>
        ''' Returns the stream underlying this ChunkedByteArray
        '''</summary>
        Public Function GetStream() As ChunkedMemoryStream
            ' Each call builds a new stream by writing every chunk in order.
            Dim stream As New ChunkedMemoryStream(Me.chunksize)

            For i As Integer = 0 To byteArray.Count() - 1
                stream.Write(byteArray(i), 0, byteArray(i).Length)
            Next

            Return stream
        End Function

        ''' <summary>
        ''' The reader constructor reads the total length, then splits the following bytes using the
        ''' recalculated chunk size.
        ''' </summary>
        Friend Sub Write(ByVal writer As StreamSectionWriter)
            ' total byte length
            writer.Write(Me.Length)

            ' bytearray
            For i As Integer = 0 To byteArray.Count - 1
                writer.Write(byteArray(i))
            Next
        End Sub

        ''' <summary>
        ''' Chunks are written back to back after the length, with nothing to mark where one chunk
        ''' ends.
        ''' </summary>
        Friend Sub Write(ByVal stream As Stream)
            ' total byte length
            stream.Write(BitConverter.GetBytes(Me.Length), 0, 4)

            ' bytearray
            For i As Integer = 0 To byteArray.Count - 1
                stream.Write(byteArray(i), 0, byteArray(i).Length)
            Next
        End Sub

#End Region

    End Class

End Namespace
