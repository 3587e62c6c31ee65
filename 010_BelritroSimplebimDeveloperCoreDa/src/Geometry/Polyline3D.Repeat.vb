' Holds an ordered list of Point3D values tagged with a GeometryType, and writes it to or reads it
' from a binary stream. AppendToBinaryStream writes one type byte, then an Int32 point count, then
' each point's own encoding. The reader constructor consumes exactly that order, so the two must
' change together.
Namespace Geometry
    Public Structure Polyline3D

        Private _Points As List(Of Geometry.Point3D)
        ReadOnly Property Points As List(Of Geometry.Point3D)
            Get
                ' A default-initialized structure has no list, so one is created on first access;
                ' code that reads the field directly sees Nothing until then.
                If _Points Is Nothing Then
                    _Points = New List(Of Point3D)
                End If

                Return _Points
            End Get
        End Property

        Private _Type As GeometryType
        ReadOnly Property Type As GeometryType
            Get
                Return _Type
            End Get
        End Property

        ReadOnly Property IsClosed As Boolean
            Get
                ' Reads the field directly, so the list must hold at least one point; a single
                ' point counts as closed, since it is both first and last.
                Return Me._Points.Item(0) = Me._Points.Item(Me._Points.Count - 1)
            End Get
        End Property

        Sub New(points As List(Of Geometry.Point3D), type As GeometryType)
            _Points = points
            _Type = type
        End Sub

        Sub New(ByVal reader As System.IO.BinaryReader)

            Me._Type = CType(reader.ReadByte(), Geometry.GeometryType)

            Dim numberOfPoints As Integer = reader.ReadInt32()

            If numberOfPoints < 0 Then
                Throw New System.IO.InvalidDataException()
            End If

            Me._Points = New List(Of Point3D)()

            For i As Integer = 0 To numberOfPoints - 1
                Me._Points.Add(New Geometry.Point3D(reader))
            Next
        End Sub

        Sub AppendToBinaryStream(writer As System.IO.BinaryWriter)
            writer.Write(CType(Me._Type, Byte))
            writer.Write(Me.Points.Count)

            For Each point In Me.Points
                point.AppendToBinaryStream(writer)
            Next
        End Sub

        Public Function GetAsBinary(cube As Cube) As Byte()
            Dim stream As Serialization.ContiguousMemoryStream
            Dim writer As IO.BinaryWriter

            stream = New Serialization.ContiguousMemoryStream()
            writer = New IO.BinaryWriter(stream)

            Me.AppendToBinaryStream(writer)

            Return stream.ToArray
        End Function

    End Structure
End Namespace
