' Wraps a single date cell value that is marked valid as soon as it is constructed. It serializes
' the value as an optional type code byte followed by its 64-bit ticks. It orders values either by
' raw date alone or with invalid values first, and shows them either in a fixed pattern or as a
' short date in the current culture. The shared IsValidDate tests whether text can be parsed.
Imports System.Globalization
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

    Public Class DateValue
        Inherits CellValueSingle
        Implements IComparable(Of DateValue)

        ''' <summary>
        ''' The time-of-day part is kept exactly as passed in, so two dates on the same day but with
        ''' different times are unequal and have different ticks.
        ''' </summary>
        Private m_value As Date
        Private m_isValid As Boolean

        ''' <summary>
        ''' Every instance built here is valid, so the formatting and CompareTo paths always use the
        ''' stored date.
        ''' </summary>
        Public Sub New(value As Date)
            m_value = value
            m_isValid = True
        End Sub

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.Date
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
        ''' Writes the Date type code only when asked, then the eight-byte tick count; the Kind is
        ''' lost because Ticks does not include it.
        ''' </summary>
        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            If (prefixWithFieldCode) Then
                stream.WriteByte(StreamFieldTypeCode.[Date])
            End If
            stream.WriteInt64(m_value.Ticks)
        End Sub

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            If (prefixWithFieldCode) Then
                writer.WriteByte(StreamFieldTypeCode.[Date])
            End If
            writer.WriteInt64(m_value.Ticks)
        End Sub

        ''' <summary>
        ''' This ordering has no validity check, and it fails with a cast error if other is a
        ''' different cell type.
        ''' </summary>
        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            Return Value.CompareTo(CType(other, DateValue).Value)
        End Function

        ''' <summary>
        ''' A non-DateValue, including a DateTimeValue holding the same instant, returns False.
        ''' </summary>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            If (TypeOf other IsNot DateValue) Then
                Return False
            End If
            Dim dateValueStruct As DateValue = CType(other, DateValue)
            Return m_value.Equals(dateValueStruct.m_value)
        End Function

        ''' <summary>
        ''' Returns Nothing rather than text when IsValid is False.
        ''' </summary>
        Public Overrides Function ToString() As String
            If (IsValid) Then
                Return m_value.ToString("")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the current culture's short date pattern, so the time part is dropped from the
        ''' output and the day/month order varies by locale.
        ''' </summary>
        Public Function ToCurrentCultureString() As String
            If (IsValid) Then
                Return m_value.ToShortDateString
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
        ''' Invalid sorts first and two invalid values are equal; otherwise the result comes from
        ''' Date.CompareTo, for example -1 when Me is earlier. Other must not be Nothing.
        ''' </summary>
        Public Overloads Function CompareTo(other As DateValue) As Integer Implements IComparable(Of DateValue).CompareTo
            Dim num As Integer
            Dim date1 As Date
            If (Not IsValid And Not other.IsValid) Then
                num = 0
            ElseIf (Not other.IsValid) Then
                num = 1
            ElseIf (Not IsValid) Then
                num = -1
            Else
                date1 = Value
                num = date1.CompareTo(other.Value)
            End If
            Return num
        End Function

        ''' <summary>
        ''' Strict mode accepts only the fixed invariant-culture format; otherwise current-culture
        ''' parsing is tried. Nothing input fails both parses and gives False.
        ''' </summary>
        Public Shared Function IsValidDate(ByVal item As String, ByVal strict As Boolean) As Boolean
            Dim dateTime2 As Date
            If (Date.TryParseExact(item, "", CultureInfo.InvariantCulture, DateTimeStyles.None, dateTime2)) Then
                Return True
            End If
            If (strict) Then
                Return False
            End If
            If (Date.TryParse(item, CultureInfo.CurrentCulture, DateTimeStyles.None, dateTime2)) Then
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace
