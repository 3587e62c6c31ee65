Imports System.Text.RegularExpressions
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
''' <summary>
''' Cell value wrapping a TimeOfDay. Each setter checks its own range before writing to the wrapped
''' value, and comparison and equality look only at that wrapped value.
''' </summary>
Public Class TimeOfDayValue
    Inherits CellValueSingle
    Implements IComparable(Of TimeOfDayValue)
#Region "Properties"

    ''' <summary>
    ''' Value of the Cell
    ''' </summary>
    Private _value As TimeOfDay

    Public Sub New(value As TimeOfDay)
        _value = value
    End Sub

    '
    ' CellValueSingle members
    '

    ' return Type
    Public Overrides ReadOnly Property Type As String
        Get
            Return "TimeOfDay"
        End Get
    End Property

    ' datatype
    Public Overrides ReadOnly Property DataType() As ColumnType
        Get
            Return ColumnType.TimeOfDay
        End Get
    End Property

    ' value
    Friend Overrides ReadOnly Property ValueInternal As Object
        Get
            Return Value
        End Get
    End Property

    '
    ' Serialization/Deserialization
    '

    Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
        If prefixWithFieldCode Then
            writer.WriteByte(StreamFieldTypeCode.TimeOfDay)
        End If

        ' The field code, then the ticks of AsDate, then the time zone string. AppendToStream
        ' writes the same order, so a reader can handle either output the same way.
        writer.WriteInt64(AsDate.Ticks)

        writer.WriteString(TimeZone)
    End Sub

    ''' <summary>
    ''' Must keep the same field code and field order as AppendToStreamSection.
    ''' </summary>
    Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
        If prefixWithFieldCode Then
            stream.WriteByte(StreamFieldTypeCode.TimeOfDay)
        End If

        stream.WriteInt64(AsDate.Ticks)

        stream.WriteString(TimeZone)
    End Sub

    '
    ' Comparisons
    '

    Public Overrides Function Equals(other As CellValueBase) As Boolean
        Dim timeOfDayCell As TimeOfDayValue

        ' Any other cell type, including Nothing, is never equal to a time of day.
        If TypeOf other Is TimeOfDayValue Then
            timeOfDayCell = CType(other, TimeOfDayValue)

            Return _value.Equals(timeOfDayCell._value)
        Else
            Return False
        End If
    End Function

#End Region

#Region "Value"


    ''' <summary>
    ''' Is the TimeOfDay Value valid
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _value.IsValid
        End Get
    End Property

    ''' <summary>
    ''' Hours part
    ''' </summary>
    ''' <exception cref="System.ArgumentException">Could not parse hours value.</exception>
    Public Property Hours() As Integer
        Get
            Return _value.Hours
        End Get
        Set
            ' 24 is accepted as well as 0 to 23.
            If Value < 0 OrElse Value > 24 Then
                Throw New ArgumentException("Could not parse hours value.")
            End If

            _value.Hours = Value
        End Set
    End Property

    ''' <summary>
    ''' Minutes part
    ''' </summary>
    ''' <exception cref="System.ArgumentException">Could not parse minutes value.</exception>
    Public Property Minutes() As Integer
        Get
            Return _value.Minutes
        End Get
        Set
            If Value < 0 OrElse Value > 59 Then
                Throw New ArgumentException("Could not parse minutes value.")
            End If

            _value.Minutes = Value
        End Set
    End Property

    ''' <summary>
    ''' Seconds part
    ''' </summary>
    ''' <exception cref="System.ArgumentException">Could not parse seconds value.</exception>
    Public Property Seconds() As Integer
        Get
            Return _value.Seconds
        End Get
        Set
            If Value < 0 OrElse Value > 59 Then
                Throw New ArgumentException("Could not parse seconds value.")
            End If

            _value.Seconds = Value
        End Set
    End Property


    ''' <summary>
    ''' Has second fraction
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property HasSecondFractions() As Boolean
        Get
            Return _value.HasSecondFractions
        End Get
    End Property

    ''' <summary>
    ''' represents the seconds after the comma e.g. 12.656591 => .656591
    ''' </summary>
    ''' <exception cref="System.ArgumentException">SecondFraction value is invalid: [value].</exception>
    Public Property SecondFractions() As String
        Get
            Return _value.SecondFractions
        End Get
        Set
            Dim result As Integer

            ' Nothing or an empty string clears the fraction rather than failing.
            If String.IsNullOrEmpty(Value) Then
                _value.SecondFractions = Nothing
                Return
            End If

            ' Surrounding spaces are dropped before the check and are not stored.
            Value = Value.Trim()

            ' Only an optional sign and digits within Int32 range get through. A value such as
            ' "1.5", or a digit string too long for Int32, is rejected. The trimmed text is stored
            ' as given, so leading zeros such as "000123" are kept.
            If Int32.TryParse(Value, result) Then
                If result >= 0 Then
                    _value.SecondFractions = Value
                Else
                    Throw New ArgumentException("SecondFraction value is invalid: " & Value)
                End If
            Else
                Throw New ArgumentException("SecondFraction value is invalid: " & Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Return the Millisecond
    ''' </summary>
    Public Property Milliseconds() As Integer
        Get
            Return _value.Milliseconds
        End Get
        Set
            ' Zero removes the fraction instead of storing zeros, so HasSecondFractions follows
            ' the milliseconds.
            If Value = 0 Then
                _value.SecondFractions = Nothing
            ElseIf Value < 0 OrElse Value > 999 Then
                Throw New ArgumentException("Could not parse milliseconds value. " & Value)
            Else
                ' The value is padded to three digits: 5 is stored as "005".
                _value.SecondFractions = Value.ToString("000")
            End If
        End Set
    End Property
#End Region

#Region "slow time zone"
    ''' <summary>
    ''' Returns true if timezone is set
    ''' </summary>
    ''' <value>
    ''' 	<c>true</c> if timezone is set; otherwise, <c>false</c>.
    ''' </value>
    Public ReadOnly Property HasTimeZone() As Boolean
        Get
            Return _value.HasTimeZone
        End Get
    End Property

    ''' <summary>
    ''' The TimeZone in which this DateTime is given. may be nothing.
    ''' </summary>
    ''' <exception cref="System.ArgumentException">TimeZone is invalid: [value].</exception>
    Public Property TimeZone() As String
        Get
            Return _value.TimeZone
        End Get
        Set
            ' Nothing or empty clears the zone. Otherwise the text must be Z or an offset such as
            ' "+02:30".
            If String.IsNullOrEmpty(Value) OrElse Regex.IsMatch(Value, "\A(?:Z|[+-]\d{2}\:\d{2})\z") Then
                _value.TimeZone = Value
            Else
                Throw New ArgumentException("TimeZone is invalid. One of the following formats is expected: Z, [+-]\d{2}\:\d{2}")
            End If
        End Set
    End Property

#End Region

#Region "Value/AsDate"
    ''' <summary>
    ''' AsDate returns the time in a DateTime representation for quick version of arithmetics and readability
    ''' </summary>
    ''' <value>Time of the day as DateTime value.</value>
    Public ReadOnly Property AsDate() As Date
        Get
            Return _value.AsDate
        End Get
    End Property

    ''' <summary>
    ''' Initializes the TimeOfDay with a Date
    ''' </summary>
    ''' <param name="item">The given Date</param>
    Public Sub SetValuesFromDate(ByVal item As Date)
        ' Hours, minutes and seconds go straight into the wrapped value without the property range
        ' checks. A Date always gives 0 to 23, 0 to 59 and 0 to 59.
        _value.Hours = item.Hour
        _value.Minutes = item.Minute
        _value.Seconds = item.Second
        ' This goes through the Milliseconds setter, so a whole-second Date clears any earlier
        ' fraction.
        Milliseconds = item.Millisecond
    End Sub
#End Region

    Public ReadOnly Property Value() As TimeOfDay
        Get
            Return _value
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _value.ToString
    End Function

    Public Function ToMinimalString() As String
        Return _value.ToMinimalString
    End Function

    Public Function CompareTo(ByVal other As TimeOfDayValue) As Integer Implements IComparable(Of TimeOfDayValue).CompareTo
        Return CompareToInternal(other)
    End Function

    Public Overrides Function CompareToInternal(ByVal other As CellValueBase) As Integer
        ' The other value must be a TimeOfDayValue, or the cast throws InvalidCastException.
        Return Value.CompareTo(CType(other, TimeOfDayValue).Value)
    End Function

#Region "Utility methods"
    ''' <summary>
    ''' Gets whether the string can be parsed as a valid TimeOfDay
    ''' </summary>
    ''' <example>
    ''' 12:00<br/>
    ''' 12:00:03Z<br/>
    ''' 12:00:03+02:30<br/>
    ''' 12:00:03-02:30<br/>
    ''' 12:00:03.345<br/>
    ''' 12:00:03.345Z<br/>
    ''' 12:00:03.345+02:30<br/>
    ''' 12:00:03.345-02:30
    ''' </example>
    ''' <param name="value">String to be tested</param>
    ''' <param name="strict">Strict conformance to International standard. Set to false to trigger a loose value test.</param>
    ''' <returns></returns>
    Public Shared Function IsValidTimeOfDay(ByVal value As String, ByVal strict As Boolean) As Boolean
        If strict Then
            ' test if value matched the testvalue
            If Regex.Match(value, "").Success Then
                Return Regex.Match(value, "").Success OrElse Regex.Match(value, "").Success OrElse Regex.Match(value, "").Success
            Else
                Return False
            End If
        Else
            If Regex.Match(value, "").Success OrElse Regex.Match(value, "").Success OrElse Regex.Match(value, "").Success Then
                Return True
            ElseIf Regex.Match(value, "").Success Then
                If Regex.Match(value, "").Success OrElse Regex.Match(value, "").Success Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

#End Region
End Class
End Namespace
