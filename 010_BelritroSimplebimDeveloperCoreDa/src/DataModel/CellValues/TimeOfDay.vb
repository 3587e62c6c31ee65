Namespace DataModel.CellValues
''' <summary>
''' A day-independent time of day with optional seconds, second fractions and time zone.
''' </summary>
Public Structure TimeOfDay
    Implements IComparable(Of TimeOfDay)


#Region "Field"

    Private _hours As Int32
    Private _minutes As Int32
    Private _seconds As Int32
    Private _secondFractions As String
    Private _timeZone As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates an empty TimeOfDay with no components.
    ''' </summary>
    ''' <param name="empty">
    ''' Distinguishes this constructor; the value is not used.
    ''' </param>
    Friend Sub New(empty As Boolean)

        ' -1 marks a missing numeric part, and the Has* properties test against it. Nothing marks
        ' a missing text part.
        _hours = -1
        _minutes = -1
        _seconds = -1
        _secondFractions = Nothing
        _timeZone = Nothing

    End Sub

    ''' <summary>
    ''' No range checks are made here, and -1 in a numeric argument means that part is missing.
    ''' </summary>
    Friend Sub New(hours As Int32, minutes As Int32, seconds As Int32, secondFractions As String, timeZone As String)

        _hours = hours
        _minutes = minutes
        _seconds = seconds
        _secondFractions = secondFractions
        _timeZone = timeZone

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Indicates whether the time-of-day is valid.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get

            Return _hours <> -1 OrElse
                   _minutes <> -1 OrElse
                   _seconds <> -1 OrElse
                   _secondFractions IsNot Nothing

        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the current value has hours.
    ''' </summary>
    Public ReadOnly Property HasHours As Boolean
        Get

            Return _hours > -1

        End Get
    End Property

    ''' <summary>
    ''' Retrieves the hours value, or zero when not available.
    ''' </summary>
    Public Property Hours As Int32
        Get

            If _hours = -1 Then

                ' Nothing for an Int32 is 0, so a missing part reads as 0. HasHours is the only
                ' way to tell a missing part from a real zero.
                Return Nothing

            Else

                Return _hours

            End If

        End Get
        Friend Set(value As Int32)
            _hours = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the current value has minutes.
    ''' </summary>
    Public ReadOnly Property HasMinutes As Boolean
        Get

            Return _minutes > -1

        End Get
    End Property

    ''' <summary>
    ''' Retrieves the minutes value, or zero when not available.
    ''' </summary>
    Public Property Minutes As Int32
        Get

            If _minutes = -1 Then

                ' Nothing for an Int32 is 0. Use HasMinutes to tell a missing part from a real
                ' zero.
                Return Nothing

            Else

                Return _minutes

            End If

        End Get
        Friend Set(value As Int32)
            _minutes = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the current value has seconds.
    ''' </summary>
    Public ReadOnly Property HasSeconds As Boolean
        Get

            Return _seconds > -1

        End Get
    End Property

    ''' <summary>
    ''' Retrieves the seconds value, or zero when not available.
    ''' </summary>
    Public Property Seconds As Int32
        Get

            If _seconds = -1 Then

                ' Nothing for an Int32 is 0. Use HasSeconds to tell a missing part from a real
                ' zero.
                Return Nothing

            Else

                Return _seconds

            End If

        End Get
        Friend Set(value As Int32)
            _seconds = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the current value has second fractions.
    ''' </summary>
    Public ReadOnly Property HasSecondFractions As Boolean
        Get

            ' Nothing and an empty string both mean no fractions here.
            Return Not String.IsNullOrEmpty(_secondFractions)

        End Get
    End Property

    ''' <summary>
    ''' Retrieves the seconds fractions value wheter available or not, it can be a decimal string representing some significant-digits fractions of the seconds, otherwise it's empty string.
    ''' </summary>
    Public Property SecondFractions As String
        Get

            If HasSecondFractions Then

                Return _secondFractions

            Else

                Return String.Empty

            End If

        End Get
        Friend Set(value As String)
            _secondFractions = value
        End Set
    End Property

    ''' <summary>
    ''' Retrieves the seconds fractions as millisecond digits.
    ''' </summary>
    Public ReadOnly Property Milliseconds As Int32
        Get

            If Not HasSecondFractions Then

                Return Nothing

            Else

                ' The fraction digits are read as a whole number and scaled by their count, so "5"
                ' gives 5 / 10 * 1000 = 500 and "25" gives 250. Digits past the third are rounded
                ' away by CInt, so "1234" gives 123.
                Return CInt(CInt(_secondFractions) / (10.0 ^ _secondFractions.Length) * 1000.0)

            End If

        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the current value has time zone.
    ''' </summary>
    Public ReadOnly Property HasTimeZone As Boolean
        Get

            ' An empty zone string still counts as present. Second fractions treat an empty string
            ' as missing.
            Return _timeZone IsNot Nothing

        End Get
    End Property

    ''' <summary>
    ''' Retrieves the time zone for the current value it's available or if had defined.
    ''' </summary>
    Public Property TimeZone As String
        Get

            If HasTimeZone Then

                Return _timeZone

            Else

                Return String.Empty

            End If

        End Get
        Friend Set(value As String)
            _timeZone = value
        End Set
    End Property

    ''' <summary>
    ''' Retrieves the current value as DateTime on the first day of year 1 (the hour 24 is taken as midnight), or an empty DateTime (0 ticks) when the value is not valid.
    ''' </summary>
    Public ReadOnly Property AsDate As DateTime
        Get

            If IsValid Then

                ' Hour 24 is stored as given but converts to 00 on the same day, so 24:00 and
                ' 00:00 give the same DateTime, hash and sort position.
                If Hours = 24 Then

                    Return New DateTime(1, 1, 1, 0, Minutes, Seconds, Milliseconds)

                Else

                    Return New DateTime(1, 1, 1, Hours, Minutes, Seconds, Milliseconds)

                End If

            Else

                ' Zero ticks is also 00:00:00.000 on that first day, so a value that is not valid
                ' sorts together with midnight.
                Return New DateTime(0L)

            End If

        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns a string representing the date-time value.
    ''' </summary>
    ''' <returns>A string representing the date-time value.</returns>
    Public Overrides Function ToString() As String

        Dim result As String

        If IsValid Then

            ' Seconds are always printed in this form, so missing seconds show as 00.
            result = String.Format("{0}:{1}:{2}", Hours.ToString("00"), Minutes.ToString("00"), Seconds.ToString("00"))

            If HasSecondFractions Then

                ' The fraction text is appended exactly as stored, with no separator added.
                result = String.Format("{0}{1}", result, SecondFractions)

            End If

            If HasTimeZone Then

                ' The zone text is appended exactly as stored, with no separator added.
                result = String.Format("{0}{1}", result, TimeZone)

            End If

        Else

            result = String.Empty

        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns a minimal representation string of the date-time value, expressing only relevant components, excluding, for example, empty seconds fractions and empty time zone.
    ''' </summary>
    ''' <returns>A string representing the date-time value.</returns>
    Public Function ToMinimalString() As String

        Dim result As String

        If IsValid Then

            result = String.Format("{0}:{1}", Hours.ToString("00"), Minutes.ToString("00"))

            ' Fractions need a seconds field in front of them, so seconds are printed whenever
            ' fractions exist, as 00 if seconds are missing.
            If HasSeconds OrElse HasSecondFractions Then

                result = String.Format("{0}:{1}", result, Seconds.ToString("00"))

            End If

            If HasSecondFractions Then

                result = String.Format("{0}{1}", result, SecondFractions)

            End If

            If HasTimeZone Then

                result = String.Format("{0}{1}", result, TimeZone)

            End If

        Else

            result = String.Empty

        End If

        Return result

    End Function

    ''' <summary>
    ''' Determines whether the specified object is equal to the current object.
    ''' </summary>
    ''' <param name="other">The object to compare with the current object.</param>
    ''' <returns>
    ''' true if the specified object is equal to the current object; otherwise, false.
    ''' </returns>
    Public Overloads Function Equals(other As TimeOfDay) As Boolean

        ' The compared properties return 0 or an empty string for missing parts, so a missing part
        ' equals an explicit zero or empty one. For example, 10:30 equals 10:30:00.
        If Hours <> other.Hours OrElse
            Minutes <> other.Minutes OrElse
            Seconds <> other.Seconds OrElse
            SecondFractions <> other.SecondFractions OrElse
            TimeZone <> other.TimeZone Then

            Return False

        Else

            Return True

        End If

    End Function

    ''' <summary>
    ''' Serves as a hash function for a particular type. GetHashCode() is suitable for use in hashing algorithms and data structures like a hash table.
    ''' </summary>
    ''' <returns>A hash code for the current object.</returns>
    Public Overrides Function GetHashCode() As Integer

        ' TimeZone returns an empty string rather than Nothing, so this never calls GetHashCode on
        ' Nothing.
        Return AsDate.GetHashCode Xor TimeZone.GetHashCode

    End Function

    ''' <summary>Indicates whether the values of two specified TimeOfDay structures are equal.</summary>
    ''' <param name="left">The first TimeOfDay.</param>
    ''' <param name="right">The second TimeOfDay.</param>
    ''' <returns>true if left and right are equal; otherwise, false.</returns>
    Public Shared Operator =(left As TimeOfDay, right As TimeOfDay) As Boolean

        If CObj(left) IsNot Nothing Then

            Return left.Equals(right)

        Else

            Return CObj(right) Is Nothing

        End If

    End Operator

    ''' <summary>Indicates whether the values of two specified TimeOfDay structures are inequal.</summary>
    ''' <param name="left">The first TimeOfDay.</param>
    ''' <param name="right">The second TimeOfDay.</param>
    ''' <returns>true if left and right are unequal; otherwise, false.</returns>
    Public Shared Operator <>(left As TimeOfDay, right As TimeOfDay) As Boolean

        ' Defined through = so the two operators always agree.
        Return Not left = right

    End Operator

    ''' <summary>Returns a value indicating whether a TimeOfDay is greater than another one.
    ''' </summary>
    ''' <param name="left">The first TimeOfDay.</param>
    ''' <param name="right">The second TimeOfDay.</param>
    ''' <returns><c>The first datetime is greater than the second datetime; otherwise false.</c></returns>
    Public Shared Operator >(left As TimeOfDay, right As TimeOfDay) As Boolean

        ' DateTime.CompareTo returns only -1, 0 or 1, which is why an exact match against 1 works
        ' here.
        Return left.CompareTo(right) = 1

    End Operator

    ''' <summary>Returns a value indicating whether a TimeOfDay is greater than or equal to another one.
    ''' </summary>
    ''' <param name="left">The first datetime.</param>
    ''' <param name="right">The second datetime.</param>
    ''' <returns><c>true</c><c>if the first datetime is greater than or equal to the second datetime; otherwise, false.</c></returns>
    Public Shared Operator >=(left As TimeOfDay, right As TimeOfDay) As Boolean

        Return left.CompareTo(right) >= 0

    End Operator

    ''' <summary>Returns a value indicating whether a TimeOfDay is less than another one.
    ''' </summary>
    ''' <param name="left">The first TimeOfDay.</param>
    ''' <param name="right">The second TimeOfDay.</param>
    ''' <returns><c>true</c><c>True if the first datetime is less than the second datetime; otherwise, false.</c></returns>
    Public Shared Operator <(left As TimeOfDay, right As TimeOfDay) As Boolean

        Return left.CompareTo(right) = -1

    End Operator

    ''' <summary>Returns a value indicating whether a TimeOfDay is less than or equal to another one.
    ''' </summary>
    ''' <param name="left">The first TimeOfDay.</param>
    ''' <param name="right">The second TimeOfDay.</param>
    ''' <returns><c>true</c><c>true if the first datetime is less than or equal to the second datetime; otherwise, false.</c></returns>
    Public Shared Operator <=(left As TimeOfDay, right As TimeOfDay) As Boolean

        Return left.CompareTo(right) <= 0

    End Operator

#Region "Friend"

    ''' <summary>
    ''' These setters change the structure in place. Calling one on a copy, such as a value read
    ''' from a property, leaves the original unchanged.
    ''' </summary>
    Friend Sub Setup_Hours(a As Int32)
        _hours = a
    End Sub

    Friend Sub Setup_Minutes(a As Int32)
        _minutes = a
    End Sub

    Friend Sub Setup_Seconds(a As Int32)
        _seconds = a
    End Sub

    Friend Sub Setup_SecondFractions(a As String)
        _secondFractions = a
    End Sub

    Friend Sub Setup_TimeZone(a As String)
        _timeZone = a
    End Sub

#End Region

#End Region

#Region "Interfaces Implementation"

#Region "System.IComparable(Of TimeOfDay)"

    ''' <summary>
    ''' Compares the current instance with another object of the same type and returns an integer that indicates whether the current instance precedes, follows, or occurs in the same position in the sort order as the other object.
    ''' </summary>
    ''' <param name="other">An object to compare with this instance.</param>
    ''' <returns>A 32-bit signed integer that indicates whether this instance precedes, follows, or occurs in the same position in the sort order as the other parameter. Less than zero ⇒ This instance precedes other in the sort order. Zero ⇒ This instance occurs in the same position in the sort order as other. Greater than zero ⇒ This instance follows other in the sort order.</returns>
    Public Function CompareTo(other As TimeOfDay) As Integer Implements IComparable(Of TimeOfDay).CompareTo

        ' Ordering goes only through AsDate, so the time zone and any fraction digits beyond
        ' milliseconds have no effect on the result.
        Return AsDate.CompareTo(other.AsDate)

    End Function

#End Region

#End Region

End Structure
End Namespace
