' Wraps one immutable Double as a typed cell value, tagged "DOUBLE" and ColumnType.Double. It
' supplies the equality, hashing, ordering and binary output the CellValueBase family expects.
' Both serialization paths can write a StreamFieldTypeCode.Double byte before the number, so a
' reader can find the type when values of several kinds share a stream.
Imports System.Globalization
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

    Public NotInheritable Class DoubleValue
        Inherits CellValueSingle
        Implements IComparable(Of DoubleValue)

        Public ReadOnly Property Value As Double

        Public Sub New(value As Double)
            _Value = value
        End Sub

    ''' <summary>
    ''' Formats with the current culture, so 1.5 may come out as "1,5" where the culture uses a
    ''' comma as the decimal separator.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _value.ToString(CultureInfo.CurrentCulture())
    End Function

    Public Overrides Function ToDouble() As Double?
        Return _value
    End Function

    Public Overrides ReadOnly Property Type As String
        Get
            Return "DOUBLE"
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        Return _value.GetHashCode
    End Function

    ''' <summary>
    ''' Uses the = operator, so NaN is never equal to itself here. CompareToInternal uses
    ''' Double.CompareTo instead, which treats two NaNs as equal and sorts NaN below every number.
    ''' </summary>
    Public Overrides Function Equals(other As CellValueBase) As Boolean
        If TypeOf other Is DoubleValue Then
            Return Me.Value = DirectCast(other, DoubleValue).Value
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property DataType As ColumnType
        Get
            Return ColumnType.[Double]
        End Get
    End Property

    Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
        If prefixWithFieldCode Then
            writer.WriteByte(StreamFieldTypeCode.Double)
        End If
        writer.Write(_value)
    End Sub

    Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
        If prefixWithFieldCode Then
            stream.WriteByte(StreamFieldTypeCode.Double)
        End If
        stream.WriteDouble(_value)
    End Sub

    Friend Overrides ReadOnly Property ValueInternal As Object
        Get
            Return Value
        End Get
    End Property

    Public Function CompareTo(other As DoubleValue) As Integer Implements IComparable(Of DoubleValue).CompareTo
        Return CompareToInternal(other)
    End Function

    ''' <summary>
    ''' other must be a DoubleValue; any other subtype makes DirectCast throw InvalidCastException.
    ''' </summary>
    Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
        Dim other_VL = DirectCast(other, DoubleValue)

        Dim x As Double = Me.Value
        Dim y As Double = other_VL.Value
        Return x.CompareTo(y)
    End Function
End Class

End Namespace
