Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

    ''' <summary>Represents an logical value.</summary>
    Partial Public NotInheritable Class LogicalValue
        Inherits CellValueSingle

        Private _value As LogicalType

        Public ReadOnly Property Value As LogicalType
            Get
                Return _value
            End Get
        End Property

        ''' <summary>Initializes new instance</summary>
        Public Sub New(ByVal value As LogicalType)
            _value = value
        End Sub

        Public Overrides Function ToString() As String
            Return _value.ToString()
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return LogicalStr
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            ' This is consistent with Equals because both use only _value.
            Return _value.GetHashCode()
        End Function

        Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean
            ' Returns False for Nothing and for any cell type other than LogicalValue.
            Return TypeOf (other) Is LogicalValue _
                   AndAlso _value = DirectCast(other, LogicalValue).Value
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.Logical
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
            ' Byte 13 comes before the value only when prefixWithFieldCode is true, and
            ' AppendToStream must write the same code.
            If prefixWithFieldCode Then writer.WriteByte(13)
            ' The value is stored as its integer form, so changing the numbers behind LogicalType
            ' changes what is written and what earlier streams mean.
            writer.WriteInt32(CInt(_value))
        End Sub

        Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then stream.WriteByte(13)
            stream.WriteInt32(CInt(_value))
        End Sub

        Friend Overrides ReadOnly Property ValueInternal() As Object
            Get
                Return _value
            End Get
        End Property

    End Class

End Namespace
