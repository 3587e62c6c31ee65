' Reads a cube's binary stream section by section through one BinaryReader: primitive values,
' length-prefixed arrays and byte blocks, and strings that the stream stores only as Int32 keys
' into the cube's string table. Every read moves the shared base stream position, so callers must
' read in exactly the order the data was written; they can query, set or rewind that position.
' Section headers are Int64 body lengths, which let a caller validate a section or skip past it.
' On seekable streams, lengths are checked against the remaining bytes before reading, so
' truncated data fails instead of yielding a short result.
Imports System.IO

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Serialization
Public Class StreamSectionReader
    Private ReadOnly m_reader As BinaryReader
    Private ReadOnly m_cube As Cube
    Private ReadOnly m_modelViewLoader As IModelViewLoader

    Friend Sub New(ByVal reader As BinaryReader, ByVal cube As Cube, ByVal modelViewLoader As IModelViewLoader)
        m_cube = cube
        m_reader = reader
        m_modelViewLoader = modelViewLoader
    End Sub

    Friend ReadOnly Property CurrentReadPosition() As Long
        Get
            Return m_reader.BaseStream.Position
        End Get
    End Property
    Friend Sub SetCurrentReadPosition(ByVal position As Long)
        m_reader.BaseStream.Position = position
    End Sub

    ''' <summary>
    ''' The Int64 header counts from the end of the header itself: at position 100 with a value of
    ''' 40, the header ends at 108 and the seek lands on 148.
    ''' </summary>
    Friend Sub SkipValue()
        Dim newPosition As Long = m_reader.ReadInt64()
        If newPosition < 0 Then
            Throw New InvalidDataException()
        End If
        Me.EnsureAvailable(newPosition)
        m_reader.BaseStream.Seek(newPosition, SeekOrigin.Current)
    End Sub
    ''' <summary>
    ''' Reports the header text as a warning, then skips the body by its length exactly as SkipValue
    ''' does.
    ''' </summary>
    Friend Sub SkipMisinterpretedStreamId(ByVal commentHeader As String)
        Application.ReportWarning(commentHeader)
        Me.SkipValue()
    End Sub
    Friend Sub SkipCommentBlock()
        Me.SkipCommentBlock(String.Empty)
    End Sub
    ''' <summary>
    ''' Consumes only the Int64 header; its value is reported as information only when header text
    ''' is given.
    ''' </summary>
    Friend Sub SkipCommentBlock(ByVal commentHeader As String)
        Dim newPosition As Long = m_reader.ReadInt64()
        If Not String.IsNullOrEmpty(commentHeader) Then
            Application.ReportInformation(String.Format("Human readable text block header {0}: {1}", commentHeader, newPosition))
        End If
    End Sub
    ''' <summary>Reads the header (body length) of a section whose type byte was just read; a negative length is invalid data.</summary>
    Friend Sub Validate(ByVal sectionName As String)
        If m_reader.ReadInt64() < 0 Then
            Throw New InvalidDataException(sectionName)
        End If
    End Sub

    Friend Sub ResetStreamPositionToZeroBase()
        m_reader.BaseStream.Seek(0, SeekOrigin.Begin)
    End Sub
    Friend Function ReadCommentBlockDataLine() As String
        Return m_reader.ReadString()
    End Function

    ''' <summary>
    ''' The stream holds only an Int32 key here; the text comes from the cube's string table.
    ''' </summary>
    Friend Function ReadCachedString() As String
        Dim cacheKey As Integer = m_reader.ReadInt32()
        Return m_cube.GetStreamStringValue(cacheKey)
    End Function

    Friend Function ReadUri() As Uri
        Dim uri As Uri
        Dim uriString As String = Me.ReadCachedString()
        ' A null or empty string yields Nothing instead of a Uri; any other text goes to the Uri
        ' constructor, which throws on text that is not an absolute URI.
        If String.IsNullOrEmpty(uriString) Then
            uri = Nothing
        Else
            uri = New Uri(uriString)
        End If
        Return uri
    End Function

    Friend Function ReadByte() As Byte
        Return m_reader.ReadByte()
    End Function

    Friend Function ReadBytes(ByVal count As Integer) As Byte()
        Return m_reader.ReadBytes(count)
    End Function

    Friend Function ReadString() As String
        Return m_reader.ReadString()
    End Function

    ''' <summary>
    ''' An Int32 length, then that many bytes (as ContiguousByteArray.Write puts them).
    ''' </summary>
    Friend Function ReadByteArray() As Byte()
        Dim length As Integer = m_reader.ReadInt32()
        ' The length is checked before ReadBytes, so a truncated seekable stream throws
        ' EndOfStreamException rather than returning fewer bytes.
        Me.EnsureAvailable(length)
        Return m_reader.ReadBytes(length)
    End Function

    Friend Function ReadInt32() As Integer
        Return m_reader.ReadInt32()
    End Function

    ''' <summary>
    ''' An Int32 count, then that many values (as StreamSectionWriter.WriteInt32Array puts them).
    ''' </summary>
    Friend Function ReadInt32Array() As Integer()
        ' The array's upper bound is count minus one: a count of 3 gives indices 0 to 2, and a
        ' count of 0 gives an empty array.
        Dim values(m_reader.ReadInt32() - 1) As Integer
        For i As Integer = 0 To values.Length - 1
            values(i) = m_reader.ReadInt32()
        Next
        Return values
    End Function

    ''' <summary>
    ''' An Int32 count, then that many values (as StreamSectionWriter.WriteDoubleArray puts them).
    ''' </summary>
    Friend Function ReadDoubleArray() As Double()
        Dim values(m_reader.ReadInt32() - 1) As Double
        For i As Integer = 0 To values.Length - 1
            values(i) = m_reader.ReadDouble()
        Next
        Return values
    End Function

    Friend Function ReadInt64() As Long
        Return m_reader.ReadInt64()
    End Function

    Friend Function ReadDouble() As Double
        Return m_reader.ReadDouble()
    End Function

    Friend Function ReadBoolean() As Boolean
        Return m_reader.ReadBoolean()
    End Function

    Friend Function ReadSingle() As Single
        Return m_reader.ReadSingle()
    End Function

    Friend Function ReadContiguousMemoryStream(ByVal length As Integer) As ContiguousMemoryStream
        Dim memoryStream As ContiguousMemoryStream = New ContiguousMemoryStream()
        ' A zero or negative length returns an empty stream without reading anything.
        If length > 0 Then
            Me.EnsureAvailable(length)
            Dim data As Byte() = m_reader.ReadBytes(length)
            memoryStream.Write(data, 0, length)
        End If
        Return memoryStream
    End Function

    Friend Function ReadMemoryStream(ByVal length As Integer) As ContiguousMemoryStream
        If length > 0 Then
            Me.EnsureAvailable(length)
        End If
        ' Unlike ReadContiguousMemoryStream, the length is passed to the constructor before the
        ' bytes are written.
        Dim memoryStream As ContiguousMemoryStream = New ContiguousMemoryStream(length)
        If length > 0 Then
            Dim data As Byte() = m_reader.ReadBytes(length)
            memoryStream.Write(data, 0, length)
        End If
        Return memoryStream
    End Function

    ''' <summary>
    ''' Reads the name a section of a model view starts with (ModelView.Serialize writes it) and
    ''' fails when it is not the expected one, as the stream is then out of step.
    ''' </summary>
    Friend Sub CheckSectionName(ByVal expectedName As String)
        Dim name As String = m_reader.ReadString()
        ' The comparison is ordinal, so it is case-sensitive, and a mismatch stops parsing.
        If Not String.Equals(name, expectedName, StringComparison.Ordinal) Then
            Throw New CubeStreamParseException(New InvalidDataException(String.Format("Section '{0}' found where '{1}' was expected.", name, expectedName)))
        End If
    End Sub

    ''' <summary>
    ''' Stops reading: the stream holds a section version this reader does not know (Model's stream
    ''' constructor calls it for its metadata and settings sections).
    ''' </summary>
    Friend Sub ThrowUnsupportedVersion(ByVal message As String)
        Throw New CubeStreamParseException(New InvalidDataException(message))
    End Sub

    ''' <summary>Reports a problem met while reading the stream.</summary>
    Friend Sub ReportError(ByVal message As String)
        Application.ReportError(message)
    End Sub

    Friend ReadOnly Property ModelViewLoader() As IModelViewLoader
        Get
            Return m_modelViewLoader
        End Get
    End Property

    Friend Function GetData() As Byte()
        ' Works only when the base stream is a MemoryStream; otherwise the cast throws. ToArray
        ' returns the whole content whatever the current position is.
        Return CType(m_reader.BaseStream, MemoryStream).ToArray
    End Function

    Private Sub EnsureAvailable(ByVal count As Long)
        Dim stream As Stream = m_reader.BaseStream
        ' Non-seekable streams skip this check. Example: with a length of 1000 and a position of
        ' 990, a count of 20 exceeds the 10 remaining bytes and throws.
        If stream.CanSeek AndAlso count > stream.Length - stream.Position Then
            Throw New EndOfStreamException()
        End If
    End Sub

End Class
End Namespace
