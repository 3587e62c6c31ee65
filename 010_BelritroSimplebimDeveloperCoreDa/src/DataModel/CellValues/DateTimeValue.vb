' Wraps a single date-and-time cell value so it can be serialized, compared, checked for equality
' and formatted. Serialization writes an optional type code byte, then the 64-bit tick count. Two
' comparison paths exist: CompareToInternal orders raw dates only, while CompareTo first orders by
' IsValid. The shared IsValidDateTime checks whether text can be parsed as a date and time without
' building an instance.
Option Strict On

Imports System.Globalization
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

    Public Class DateTimeValue
        Inherits CellValueSingle
        Implements IComparable(Of DateTimeValue)

        ''' <summary>
        ''' The raw date that every member reads; only its ticks reach the stream, so the
        ''' DateTimeKind is not written.
        ''' </summary>
        Private m_value As Date

        Public Sub New(value As Date)
            m_value = value
        End Sub
        ''' <summary>
        ''' Gates ToString, ToCurrentCultureString and CompareTo; Equals, CompareToInternal and
        ''' serialization ignore it.
        ''' </summary>
        Private m_isValid As Boolean

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.DateTime
            End Get
        End Property

        Public Overrides ReadOnly Property Type As String
            Get
                Return ""
            End Get
        End Property

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return m_value
            End Get
        End Property

        ''' <summary>
        ''' The reader must be told separately whether the code byte is present, because the eight
        ''' tick bytes carry no marker of their own.
        ''' </summary>
        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then
                stream.WriteByte(StreamFieldTypeCode.DateTime)
            End If
            stream.WriteInt64(m_value.Ticks)
        End Sub

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then
                writer.WriteByte(StreamFieldTypeCode.DateTime)
            End If
            writer.WriteInt64(m_value.Ticks)
        End Sub

        ''' <summary>
        ''' The cast throws if other is not a DateTimeValue, and validity is ignored, unlike
        ''' CompareTo.
        ''' </summary>
        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            Return Value.CompareTo(CType(other, DateTimeValue).Value)
        End Function

        ''' <summary>
        ''' Checking the type first makes a mismatched value return False instead of throwing on the
        ''' cast; Date.Equals compares ticks only, so two dates differing only in Kind are equal.
        ''' </summary>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            If TypeOf other IsNot DateTimeValue Then
                Return False
            End If
            Dim c As DateTimeValue = CType(other, DateTimeValue)
            Return m_value.Equals(c.m_value)
        End Function

        ''' <summary>
        ''' An invalid value yields Nothing rather than an empty string, so callers must check
        ''' before using the result.
        ''' </summary>
        Public Overrides Function ToString() As String
            If (IsValid) Then
                Return m_value.ToString("")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the current culture's default pattern, so the same value prints differently on
        ''' machines with different regional settings.
        ''' </summary>
        Public Function ToCurrentCultureString() As String
            If (IsValid) Then
                Return m_value.ToString
            End If
            Return Nothing
        End Function

        Public ReadOnly Property IsValid As Boolean
            Get
                Return m_isValid
            End Get
        End Property

        Public ReadOnly Property Value As Date
            Get
                Return m_value
            End Get
        End Property

        ''' <summary>
        ''' Invalid values sort before valid ones, and two invalid values compare equal; for
        ''' example, an invalid Me against a valid other gives -1. Other must not be Nothing,
        ''' because its IsValid is read without a check.
        ''' </summary>
        Public Overloads Function CompareTo(other As DateTimeValue) As Integer Implements IComparable(Of DateTimeValue).CompareTo
            Dim j As Long
            If (Not IsValid And Not other.IsValid) Then
                j = 0
            ElseIf (Not other.IsValid) Then
                j = 1
            ElseIf (Not IsValid) Then
                j = -1
            Else
                Dim v As Date = Me.Value
                j = CType(v.CompareTo(other.Value), Long)
            End If
            Return CInt(j)
        End Function

        ''' <summary>
        ''' The parsed date is discarded; only success is reported. Strict mode accepts only the
        ''' fixed invariant-culture format, and otherwise falls back to the current culture's
        ''' lenient parsing.
        ''' </summary>
        Public Shared Function IsValidDateTime(ByVal item As String, ByVal strict As Boolean) As Boolean
            Dim k As Date
            If (Date.TryParseExact(item, "", CultureInfo.InvariantCulture, DateTimeStyles.None, k)) Then
                Return True
            End If
            If (strict) Then
                Return False
            End If
            If (Date.TryParse(item, CultureInfo.CurrentCulture, DateTimeStyles.None, k)) Then
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace
