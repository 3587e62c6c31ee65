' Holds a list of Face3D values tagged with a GeometryType, and serializes it in the same shape as
' Polyline3D: a type byte, an Int32 face count, then each face as Face3D writes it. The reader
' constructor relies on Face3D(reader) consuming exactly what Face3D.AppendToBinaryStream wrote,
' otherwise every later face is misread.
Namespace Geometry
    Public Structure Shell3D

        Private _Faces As List(Of Geometry.Face3D)
        ReadOnly Property Faces As List(Of Geometry.Face3D)
            Get
                If _Faces Is Nothing Then
                    _Faces = New List(Of Face3D)
                End If

                Return _Faces
            End Get
        End Property

        Private _ShellType As GeometryType
        ReadOnly Property ShellType As GeometryType
            Get
                Return _ShellType
            End Get
        End Property

        Public Sub New(ByVal faces As List(Of Face3D), ByVal shellType As GeometryType)
            _Faces = faces
            _ShellType = shellType
        End Sub

        Sub New(reader As IO.BinaryReader)
            Dim numberOfFaces As Integer

            Me._ShellType = CType(reader.ReadByte, GeometryType)

            numberOfFaces = reader.ReadInt32()

            ' A negative count can only come from corrupt data, so it is rejected before the loop;
            ' a count of zero gives an empty face list.
            If numberOfFaces < 0 Then
                Throw New IO.InvalidDataException()
            End If

            Me._Faces = New List(Of Face3D)()

            For i As Integer = 0 To numberOfFaces - 1
                Me._Faces.Add(New Face3D(reader))
            Next
        End Sub

        Sub AppendToBinaryStream(writer As System.IO.BinaryWriter)
            writer.Write(CType(Me._ShellType, Byte))
            writer.Write(Me.Faces.Count)

            For Each face In Me.Faces
                face.AppendToBinaryStream(writer)
            Next
        End Sub

    End Structure
End Namespace
