' Holds a date/time condition on a set of columns. It works in one of two modes, chosen by the
' constructor: a fixed list of dates, or an offset from the current time. Serialization writes the
' operator and a mode flag, then either the four offsets or a count followed by each date's ticks.
' SingleValue resolves offsets against DateTime.Now on every read, so its result changes over
' time. Equality and cloning both follow the same mode split.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns


Namespace Query


	Public Class DateTimeValueQueryItem
		Inherits ValueQueryItem

		Private _operator As DateTimeOperator
		''' <summary>
		''' Only the fixed-date constructor fills this list. The offset constructor leaves it empty.
		''' </summary>
		Private _values As List(Of Date)
		''' <summary>
		''' These offsets only matter when _valueNow is True; in fixed mode they stay zero.
		''' </summary>
		Private _valueNowDayOffset As Integer
		Private _valueNowHourOffset As Integer
		Private _valueNowMinuteOffset As Integer
		Private _valueNowSecondOffset As Double

		''' <summary>
		''' Chooses the mode, which decides what gets serialized, what SingleValue returns and how
		''' Clone rebuilds the item.
		''' </summary>
		Private _valueNow As Boolean



		Public Sub New(ByVal columnIdentities As IEnumerable(Of Identification.IdentityBase), ByVal [operator] As DateTimeOperator, ByVal value As Date)
			MyBase.New(columnIdentities)
			_operator = [operator]
			' The list is sized for the single date this constructor supplies.
			_values = New List(Of Date)(1)
			_values.Add(value)
			_valueNow = False
			_valueNowDayOffset = 0
		End Sub

		Public Sub New(ByVal columnIdentities As IEnumerable(Of Identification.IdentityBase), ByVal [operator] As DateTimeOperator, ByVal valueNowDayOffset As Integer, ByVal valueNowHourOffset As Integer, ByVal valueNowMinuteOffset As Integer, ByVal valueNowSecondOffset As Double)
			MyBase.New(columnIdentities)
			_operator = [operator]
			_valueNow = True
			' Offset mode keeps an empty list, so equality still compares the counts of both items
			' without any special case.
			_values = New List(Of Date)
			_valueNowDayOffset = valueNowDayOffset
			_valueNowHourOffset = valueNowHourOffset
			_valueNowMinuteOffset = valueNowMinuteOffset
			_valueNowSecondOffset = valueNowSecondOffset
		End Sub

		Friend Overrides Sub AppendToStreamAsSubSection(ByVal section As StreamSectionWriter)
			Dim ssw As New StreamSectionWriter(CByte(76), section)

			'Write the value id
			AppendColumnIdentitiesToStream(ssw)

			' Fields are written in a fixed order: operator, mode flag, then the mode-specific
			' data, and a reader must follow that same order.
			ssw.WriteByte(CType(_operator, Byte)) 'MAGIC NUMBER #1

			ssw.WriteBoolean(_valueNow)

			If _valueNow Then
				ssw.WriteInt32(_valueNowDayOffset) 'MAGIC NUMBER #4
				ssw.WriteInt32(_valueNowHourOffset) 'MAGIC NUMBER #5
				ssw.WriteInt32(_valueNowMinuteOffset) 'MAGIC NUMBER #6
				ssw.WriteDouble(_valueNowSecondOffset) 'MAGIC NUMBER #7
			Else
				ssw.WriteInt32(_values.Count) 'MAGIC NUMBER #2
				For Each d As Date In _values
					' Only the tick count is written per date, so a date's Kind is not stored.
					ssw.WriteInt64(d.Ticks) 'MAGIC NUMBER #3
				Next d
			End If

			ssw.Close()

		End Sub

		Public ReadOnly Property [Operator]() As DateTimeOperator
			Get
				Return _operator
			End Get
		End Property

		Public ReadOnly Property IsSingleValue() As Boolean
			Get
				' Offset mode always resolves to exactly one moment.
				If _valueNow Then
					Return True
				Else
					Return _values.Count = 1
				End If
			End Get
		End Property

		Public ReadOnly Property SingleValue() As Date
			Get
				If _valueNow Then
					Dim dateTimeNow As DateTime = DateTime.Now

					dateTimeNow = dateTimeNow.AddDays(_valueNowDayOffset)
					' Hour, minute and second offsets are folded into one seconds value; for
					' example, 2, 30 and 15.5 give 7200 + 1800 + 15.5 = 9015.5 seconds, and
					' negative offsets move back in time.
					dateTimeNow = dateTimeNow.AddSeconds(_valueNowHourOffset * 3600 + _valueNowMinuteOffset * 60 + _valueNowSecondOffset)

					Return dateTimeNow
				Else

					' In fixed mode this returns only the first stored date, which the fixed-date
					' constructor always supplies.
					Return _values.First
				End If
			End Get
		End Property

		Public ReadOnly Property Values() As ReadOnlyCollection(Of Date)
			Get
				' This is a read-only wrapper over the live list, so later changes through Values_
				' show up here.
				Return _values.AsReadOnly
			End Get
		End Property

		''' <summary>
		''' Gives assembly code direct access to the mutable list, so it can add or change dates in
		''' place.
		''' </summary>
		Friend ReadOnly Property Values_() As List(Of Date)
			Get
				Return _values
			End Get
		End Property


		Public ReadOnly Property ValueNow() As Boolean
			Get
				Return _valueNow
			End Get
		End Property

		Public ReadOnly Property ValueNowDayOffset() As Integer
			Get
				Return _valueNowDayOffset
			End Get
		End Property

		Public ReadOnly Property ValueNowHourOffset() As Integer
			Get
				Return _valueNowHourOffset
			End Get
		End Property

		Public ReadOnly Property ValueNowMinuteOffset() As Integer
			Get
				Return _valueNowMinuteOffset
			End Get
		End Property

		Public ReadOnly Property ValueNowSecondOffset() As Double
			Get
				Return _valueNowSecondOffset
			End Get
		End Property

		Public Overrides ReadOnly Property ValueType() As ColumnType
			Get
				Return ColumnType.DateTime
			End Get
		End Property

		Friend Overrides Function EqualsInternal(ByVal other As QueryItemBase) As Boolean
			If (TypeOf other Is DateTimeValueQueryItem) Then
				Dim otherDateTimeItem As DateTimeValueQueryItem = DirectCast(other, DateTimeValueQueryItem)

				If Me._operator <> otherDateTimeItem._operator Then
					Return False
				End If
				' The count check together with the membership loop below lets the dates match
				' regardless of their order.
				If _values.Count <> otherDateTimeItem._values.Count Then
					Return False
				End If
				If Me._valueNow <> otherDateTimeItem._valueNow Then
					Return False
				End If
				If Me._valueNowDayOffset <> otherDateTimeItem._valueNowDayOffset Then
					Return False
				End If
				If Me._valueNowHourOffset <> otherDateTimeItem._valueNowHourOffset Then
					Return False
				End If
				If Me._valueNowMinuteOffset <> otherDateTimeItem._valueNowMinuteOffset Then
					Return False
				End If
				If Me._valueNowSecondOffset <> otherDateTimeItem._valueNowSecondOffset Then
					Return False
				End If

				'Check to see whether the two contain any item that the other one doesn't contain as well
				For Each v As DateTime In _values
					If otherDateTimeItem._values.Contains(v) = False Then
						Return False
					End If
				Next

				Return True
			End If

			Return False
		End Function

		Public Overrides Function Clone() As QueryItemBase
			' In fixed mode, all dates are copied.
			If Me.ValueNow = False Then

				' The item is built through the single-date constructor, and then its list is
				' replaced with a copy of every date, so the clone never shares the original's
				' list.
				Dim copy As New DateTimeValueQueryItem(Me.ColumnIdentities, Me.[Operator], Me.SingleValue)
				copy._values = New List(Of Date)(_values)
				Return copy

			Else
				' Offset mode is rebuilt from the offsets rather than a resolved date, so the
				' clone still tracks the current time.
				Return New DateTimeValueQueryItem(Me.ColumnIdentities, Me.[Operator], Me.ValueNowDayOffset, Me.ValueNowHourOffset, Me.ValueNowMinuteOffset, Me.ValueNowSecondOffset)
			End If
		End Function

	End Class


End Namespace
