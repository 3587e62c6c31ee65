' Written for part 010: the piece of MeshWriter that holds its state and the stream/section helpers its other pieces
' call, which no piece declares (the obfuscated copy StreamMeshWriter lacks them too). Written from the callers,
' in the style of the Shared helpers of MeshWriter.EncodersAndStreamHelpers.
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace Global.MeshExport
Partial Friend NotInheritable Class MeshWriter

    ' Vertex positions, normals, the triangle corner indices into both, and the face (skipped) index streams.
    Private vertexStream As ContiguousMemoryStream
    ''' <summary>
    ''' Holds each unique normal as three doubles (24 bytes), so the readers seek to a stored normal
    ''' index times 24.
    ''' </summary>
    Private normalStream As ContiguousMemoryStream
    ''' <summary>
    ''' Holds three position indices per triangle; the readers rewind it to 0 and read them in
    ''' order.
    ''' </summary>
    Private indexStream As ContiguousMemoryStream
    ''' <summary>
    ''' Runs parallel to indexStream: entry k holds the normal index for the same triangle corner as
    ''' indexStream entry k.
    ''' </summary>
    Private normalIndexStream As ContiguousMemoryStream
    ''' <summary>
    ''' Holds the skipped entries, and in WriteMeshData the edge entries after them; negative values
    ''' are stored unchanged.
    ''' </summary>
    Private faceIndexStream As ContiguousMemoryStream
    ''' <summary>
    ''' Holds the normal indices that match faceIndexStream entry for entry.
    ''' </summary>
    Private headerStream As ContiguousMemoryStream

    ' Width of one stored index in indexStream, normalIndexStream and the face streams.
    Private indexEncoding As MeshEncoding.ElementKind
    ''' <summary>
    ''' The writers use this width for normalIndexStream entries.
    ''' </summary>
    Private normalEncoding As MeshEncoding.ElementKind
    ''' <summary>
    ''' The writers use this one width for both faceIndexStream and headerStream.
    ''' </summary>
    Private faceEncoding As MeshEncoding.ElementKind

    Private isOpen As Boolean
    ''' <summary>
    ''' The writers set this to the incoming record count before merging, so it can exceed the
    ''' number of unique positions.
    ''' </summary>
    Private m_VertexCount As Integer
    ''' <summary>
    ''' WriteMeshData stores its edges argument here.
    ''' </summary>
    Private m_NormalCount As Integer

    ''' <summary>
    ''' Each Shared helper takes Object and casts it, so an argument of the wrong type throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared Sub WriteInt32(ByVal writer As Object, ByVal value As Integer)
        DirectCast(writer, StreamSectionWriter).WriteInt32(value)
    End Sub

    Friend Shared Sub WriteBoolean(ByVal writer As Object, ByVal value As Boolean)
        DirectCast(writer, StreamSectionWriter).WriteBoolean(value)
    End Sub

    Friend Shared Sub WriteByte(ByVal writer As Object, ByVal value As Byte)
        DirectCast(writer, StreamSectionWriter).WriteByte(value)
    End Sub

    Friend Shared Sub WriteStream(ByVal writer As Object, ByVal stream As Object)
        DirectCast(writer, StreamSectionWriter).WriteContiguousMemoryStream(DirectCast(stream, ContiguousMemoryStream))
    End Sub

    Friend Shared Function ReadBooleanValue(ByVal reader As Object) As Boolean
        Return DirectCast(reader, StreamSectionReader).ReadBoolean()
    End Function

    Friend Shared Function ReadByteValue(ByVal reader As Object) As Byte
        Return DirectCast(reader, StreamSectionReader).ReadByte()
    End Function

    Friend Shared Function ReadInt32Value(ByVal reader As Object) As Integer
        Return DirectCast(reader, StreamSectionReader).ReadInt32()
    End Function

    Friend Shared Function ReadStreamBlock(ByVal reader As Object, ByVal length As Integer) As ContiguousMemoryStream
        Return DirectCast(reader, StreamSectionReader).ReadMemoryStream(length)
    End Function

    Friend Shared Function GetStreamLength(ByVal stream As Object) As Long
        Return DirectCast(stream, Stream).Length
    End Function

    Friend Shared Function GetStreamCapacity(ByVal stream As Object) As Long
        Return DirectCast(stream, MemoryStream).Capacity
    End Function

    ''' <summary>
    ''' GetBuffer returns the whole backing array, so bytes past Length can be unused capacity.
    ''' </summary>
    Friend Shared Function GetStreamBuffer(ByVal stream As Object) As Object
        Return DirectCast(stream, MemoryStream).GetBuffer()
    End Function

    Friend Shared Function GetReaderBaseStream(ByVal reader As Object) As Object
        Return DirectCast(reader, BinaryReader).BaseStream
    End Function

    Friend Shared Function GetWriterBaseStream(ByVal writer As Object) As Object
        Return DirectCast(writer, BinaryWriter).BaseStream
    End Function

    ''' <summary>
    ''' Returns the new position measured from the start of the stream.
    ''' </summary>
    Friend Shared Function SeekBaseStream(ByVal stream As Object, ByVal offset As Long, ByVal origin As SeekOrigin) As Long
        Return DirectCast(stream, Stream).Seek(offset, origin)
    End Function

    Friend Shared Function ReadSingleValue(ByVal reader As Object) As Single
        Return DirectCast(reader, BinaryReader).ReadSingle()
    End Function

    Friend Shared Function ReadInt16Value(ByVal reader As Object) As Short
        Return DirectCast(reader, BinaryReader).ReadInt16()
    End Function

    Friend Shared Sub WriteDoubleValue(ByVal writer As Object, ByVal value As Double)
        DirectCast(writer, BinaryWriter).Write(value)
    End Sub

    ''' <summary>
    ''' The Vector3 * Matrix4 operator applies the matrix to the vector.
    ''' </summary>
    Friend Shared Function TransformVector(ByVal vector As Object, ByVal matrix As Object) As Object
        Return DirectCast(vector, Vector3) * DirectCast(matrix, Matrix4)
    End Function

End Class
End Namespace
