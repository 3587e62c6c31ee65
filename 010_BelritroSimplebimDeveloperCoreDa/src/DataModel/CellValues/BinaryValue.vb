' Wraps a ContiguousByteArray as a single binary cell value. Equality, hashing and ordering all
' hand off to the wrapped array. The two stream writers emit an optional ByteArray field code and
' then whatever the array writes for itself. ToString reports only the type name, never the bytes.
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
    Public NotInheritable Class BinaryValue
        Inherits CellValueSingle
        Implements IComparable(Of BinaryValue)

        Public ReadOnly Property Value As ContiguousByteArray

        Public Sub New(ByVal value As ContiguousByteArray)
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return Me.Type
        End Function
        Public Overrides ReadOnly Property Type As String
            Get
                Return "BinaryValue"
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            Return Me.Value.GetHashCode
        End Function

        ''' <summary>
        ''' Returns False for any value that is not a BinaryValue, including Nothing, because TypeOf
        ''' on Nothing is False; otherwise the two wrapped arrays decide.
        ''' </summary>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            If TypeOf (other) Is BinaryValue Then

                Return Me.Value.Equals(DirectCast(other, BinaryValue).Value)

            Else
                Return False
            End If

        End Function

        Public Overrides ReadOnly Property DataType As Columns.ColumnType
            Get
                Return Columns.ColumnType.Binary
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' When prefixWithFieldCode is False, only the array payload is written, and nothing in the
        ''' output marks it as binary.
        ''' </summary>
        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)

            If prefixWithFieldCode Then
                writer.WriteByte(StreamFieldTypeCode.ByteArray)
            End If

            Me.Value.WriteTo(writer)

        End Sub

        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)

            If prefixWithFieldCode Then
                stream.WriteByte(StreamFieldTypeCode.ByteArray)
            End If

            Me.Value.WriteToStream(stream)

        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Me.Value
            End Get
        End Property

        Public Overloads Function CompareTo(other As BinaryValue) As Integer Implements IComparable(Of BinaryValue).CompareTo
            Return Me.CompareToInternal(other)
        End Function
        ''' <summary>
        ''' Casts without checking. An argument that is not a BinaryValue raises
        ''' InvalidCastException, and Nothing raises NullReferenceException when its Value is read.
        ''' CompareTo also routes through here.
        ''' </summary>
        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            Return Me.Value.CompareTo(DirectCast(other, BinaryValue).Value)
        End Function

    End Class
End Namespace
