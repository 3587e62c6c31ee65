' Wraps one 32-bit integer as a cell value. It is readable as an Integer, as a Double, or as a
' boxed object, and reports its column type as Integer. Both serialization paths write an optional
' Integer field-code byte, then the four-byte value. Ordering follows the integer value.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
Partial Public NotInheritable Class IntegerValue
    Inherits CellValueSingle
    Implements IComparable(Of IntegerValue)

#Region " Instance Members "

    Public Shadows ReadOnly Property Value As Integer
        Get
            Return _value
        End Get
    End Property



    Public Overrides Function ToDouble() As Double?
        ' Every Integer converts exactly to Double, so the result always has a value, e.g. 42
        ' gives 42.0.
        Return CType(_value, Double)
    End Function

    Public Overrides ReadOnly Property Type As String
        Get
            Return "Integer"
        End Get
    End Property



    Public Overrides ReadOnly Property DataType As ColumnType
        Get
            Return ColumnType.Integer
        End Get
    End Property

    ''' <summary>
    ''' Here the field code is written by default; AppendToStream needs the flag passed explicitly.
    ''' With False only the four value bytes are written.
    ''' </summary>
    Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)

        If prefixWithFieldCode Then
            writer.WriteByte(StreamFieldTypeCode.Integer)
        End If
        writer.WriteInt32(_value)

    End Sub

    Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
        If prefixWithFieldCode Then
            stream.WriteByte(StreamFieldTypeCode.Integer)
        End If
        stream.WriteInt32(Me._value)
    End Sub

    Friend Overrides ReadOnly Property ValueInternal As Object
        Get
            Return Value
        End Get
    End Property

#End Region

#Region " Interface Members "

    Public Overloads Function CompareTo(ByVal other As IntegerValue) As Integer Implements IComparable(Of IntegerValue).CompareTo
        Return CompareToInternal(CType(other, CellValueBase))
    End Function

    Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
        ' DirectCast throws InvalidCastException when other is a different cell value type, so
        ' only IntegerValue instances can be compared.
        Return Me._value.CompareTo(DirectCast(other, IntegerValue)._value)
    End Function

#End Region

End Class
End Namespace
