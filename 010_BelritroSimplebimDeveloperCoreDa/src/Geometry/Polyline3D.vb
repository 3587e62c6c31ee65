Imports System.IO

Namespace Geometry

    ''' <summary>
    ''' Polyline 3D
    ''' </summary>
    Public Structure Polyline3D

        Private mPoints As List(Of Point3D)

        Private mType As GeometryType

        Public Sub New(ByVal points As List(Of Point3D), ByVal type As GeometryType)
            Me.New()
            ' The caller's list is kept by reference, so later changes the caller makes to it show
            ' up in this polyline.
            Me.mPoints = points
            Me.mType = type
        End Sub


        ''' <summary>
        ''' Ponts of the polyline
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Points() As List(Of Point3D)
            Get
                ' A default Polyline3D has no list, so one is created on first access.
                If Me.mPoints Is Nothing Then
                    Me.mPoints = New List(Of Point3D)
                End If
                Return Me.mPoints
            End Get
        End Property

        ''' <summary>
        ''' Polyline type
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Type() As GeometryType
            Get
                Return Me.mType
            End Get
        End Property

        ''' <summary>
        ''' True if the polyline represents a closed shape, False otherwise
        ''' </summary>
        Public ReadOnly Property IsClosed() As Boolean
            Get
                ' Uses the field directly, so a default value or an empty list throws instead of
                ' returning a result.
                Return Me.mPoints(0) = Me.mPoints(Me.mPoints.Count - 1)
            End Get
        End Property

        ''' <summary>
        ''' Required by the geometry stream protocol
        ''' </summary>
        ''' <param name="reader">stream reader</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal reader As BinaryReader)
            ' Layout read here is one type byte, a point count, then the points, as
            ' AppendToBinaryStream writes them.
            Me.mType = CType(reader.ReadByte(), GeometryType)
            Dim count As Integer = reader.ReadInt32()
            If count < 0 Then
                Throw New InvalidDataException("Invalid point count in geometry stream.")
            End If
            ' When count is 0 the loop runs from 0 to -1 and reads no points.
            Dim length As Integer = count - 1
            Dim capacity As Integer = 0
            Dim baseStream As Stream = reader.BaseStream
            If baseStream IsNot Nothing AndAlso baseStream.CanSeek Then
                ' Capacity is capped by the bytes left, so a corrupt huge count cannot preallocate
                ' a huge list. For example, a count of 1,000,000 with 40 bytes left gives a
                ' capacity of 40. Non-seekable streams start at 0 and grow.
                capacity = CInt(System.Math.Min(CLng(count), System.Math.Max(0L, baseStream.Length - baseStream.Position)))
            End If
            Me.mPoints = New List(Of Point3D)(capacity)
            For i As Integer = 0 To length
                Me.mPoints.Add(New Point3D(reader))
            Next
        End Sub

        ''' <summary>
        ''' Required by the geometry stream protocol
        ''' </summary>
        ''' <param name="writer">stream writer</param>
        ''' <remarks></remarks>
        Public Sub AppendToBinaryStream(ByVal writer As BinaryWriter)
            writer.Write(CType(Me.mType, Byte))
            writer.Write(Me.Points.Count)
            For Each point As Point3D In Me.Points
                point.AppendToBinaryStream(writer)
            Next
        End Sub

        ''' <summary>
        ''' Return the binary version of the element.
        ''' </summary>
        Public Function GetAsBinary(cube As Cube) As Byte()
            Using ms As New Serialization.ContiguousMemoryStream()
                Using writer As New BinaryWriter(ms)
                    ' The writer is disposed before ToArray so that all buffered bytes are flushed
                    ' into the stream.
                    AppendToBinaryStream(writer)
                End Using
                Return ms.ToArray()
            End Using
        End Function

    End Structure
End Namespace
