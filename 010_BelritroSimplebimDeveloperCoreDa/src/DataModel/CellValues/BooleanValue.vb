' Wraps one Boolean as a typed cell value. It converts to a number, compares for equality and
' order only against other BooleanValue instances, and writes itself to either of two binary
' outputs. Each output can be preceded by the Boolean field type code.
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports System.Globalization

Namespace DataModel.CellValues
    Public NotInheritable Class BooleanValue
        Inherits CellValueSingle
        Implements IComparable(Of BooleanValue)

        Private _value As Boolean

        Public Sub New(value As Boolean)
            _value = value
        End Sub

        Public ReadOnly Property Value As Boolean
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' Boolean ignores the format provider, so this yields "True" or "False" in any culture.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _value.ToString(CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' True maps to 1 and false to 0, so this never returns Nothing.
        ''' </summary>
        Public Overrides Function ToDouble() As Double?
            If (_value) Then
                Return 1
            Else
                Return 0
            End If
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return My.Resources.DataTypeNameBoolean
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            Return _value.GetHashCode()
        End Function

        ''' <summary>
        ''' Any other cell value type, or Nothing, is unequal, which keeps this consistent with
        ''' GetHashCode.
        ''' </summary>
        Public Overrides Function Equals(other As CellValueBase) As Boolean

            If TypeOf other Is BooleanValue Then
                Return Value = DirectCast(other, BooleanValue).Value
            End If
            Return False
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.Boolean
            End Get
        End Property

        ''' <summary>
        ''' When prefixWithFieldCode is False only the value is written, so a reader must learn the
        ''' type from elsewhere.
        ''' </summary>
        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            If (prefixWithFieldCode) Then
                writer.WriteByte(StreamFieldTypeCode.[Boolean])
            End If
            writer.WriteBoolean(_value)
        End Sub

        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            If (prefixWithFieldCode) Then
                stream.WriteByte(StreamFieldTypeCode.[Boolean])
            End If
            ' BitConverter gives a one-byte array for a Boolean: 1 for True, 0 for False.
            stream.WriteByte(BitConverter.GetBytes(_value)(0))
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Value
            End Get
        End Property

        Public Overloads Function CompareTo(other As BooleanValue) As Integer Implements IComparable(Of BooleanValue).CompareTo
            Return CompareToInternal(other)
        End Function

        ''' <summary>
        ''' Other must be a non-null BooleanValue, or the cast or member access throws; False sorts
        ''' before True.
        ''' </summary>
        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            Return Value.CompareTo(DirectCast(other, BooleanValue).Value)
        End Function

    End Class
End Namespace
