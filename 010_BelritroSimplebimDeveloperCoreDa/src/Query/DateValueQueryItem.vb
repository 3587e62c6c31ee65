Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
    ''' <summary>
    ''' Represents an value query item that deals with dates.
    ''' This query item can compare date values.
    ''' </summary>
    Public Class DateValueQueryItem
        Inherits ValueQueryItem

        ''' <summary>
        ''' The operator used to compare.
        ''' </summary>
        Dim _operator As DateOperator

        ''' <summary>
        ''' The value to compare.
        ''' </summary>
        Dim _value As DateTime

        ''' <summary>
        ''' An offset in days for the value today. The value is set to DateTime.Now + Offset at any time.
        ''' </summary>
        Dim _valueTodayOffset As Int32
        ''' <summary>
        ''' True, if the ValueTodayOffset field is set, false otherwise.
        ''' </summary>
        Dim _usesValueToday As Boolean

        ''' <summary>
        ''' Creates a new DateValueQueryItem object using the specified operator and value.
        ''' </summary>
        ''' <param name="columnIdentities">All columns that are described by this query item.</param>
        ''' <param name="operator">The relational operator.</param>
        ''' <param name="value">The value used in the right side of the expression.</param>
        <System.Diagnostics.DebuggerStepThrough()>
        Public Sub New(ByVal columnIdentities As IEnumerable(Of IdentityBase), ByVal [operator] As DateOperator, ByVal value As DateTime)
            ' Fixed-date mode. The offset is cleared to 0 so that Value returns this date and
            ' equality sees a zero offset on both sides.
            MyBase.New(columnIdentities)
            _operator = [operator]
            _value = value
            _usesValueToday = False
            _valueTodayOffset = 0
        End Sub

        ''' <summary>
        ''' Creates a new DateValueQueryItem using the specified operator and an offset.
        ''' The value is set to DateTime.Now + Valuetodayoffset everytime it is needed.
        ''' </summary>
        ''' <param name="columnIdentities">All columns that are described by this query item.</param>
        ''' <param name="operator">The relational operator.</param>
        ''' <param name="valueTodayOffset">Specifies a number of days that is added on the value that is set everytime to DateTime.Now.</param>
        <System.Diagnostics.DebuggerStepThrough()>
        Public Sub New(ByVal columnIdentities As IEnumerable(Of IdentityBase), ByVal [operator] As DateOperator, ByVal valueTodayOffset As Int32)
            ' Offset mode. _value keeps its default DateTime, so two offset items never differ on
            ' _value in EqualsInternal.
            MyBase.New(columnIdentities)
            Me._operator = [operator]
            Me._usesValueToday = True
            Me._valueTodayOffset = valueTodayOffset
        End Sub

        ''' <summary>
        ''' Serializes the specific attributes to a stream.
        ''' UidCount               Type
        ''' SByte                   Byte            Fix. |0x35|
        ''' QueryItem_ColumnName's                  The columns that are used.
        ''' Byte                    Byte            Operator
        ''' Boolean                 Boolean         True, if the offset to today is used.
        ''' Int32 / Int64           Int32 / Int64   Offset (if ValueToday is true) or the ticks of the value
        ''' Byte                    Byte            Fix. |0xFF|
        ''' </summary>
        ''' <param name="section">The stream to write to.</param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub AppendToStreamAsSubSection(ByVal section As StreamSectionWriter)
            With section
                ' 53 is the section type 0x35 from the layout above.
                Dim valueSection As New StreamSectionWriter(53, section)
                MyBase.AppendColumnIdentitiesToStream(valueSection)
                valueSection.WriteByte(CByte(Me._operator))
                valueSection.WriteBoolean(Me._usesValueToday)
                ' Only one of the two values is written, and the Boolean before it selects which.
                ' A reader must read that flag first to know whether 4 bytes (Int32 offset) or 8
                ' bytes (Int64 ticks) follow.
                If Me._usesValueToday Then
                    valueSection.WriteInt32(Me._valueTodayOffset)
                Else
                    ' Ticks count 100-nanosecond units since 0001-01-01. DateTime.Kind is not part
                    ' of the value written.
                    valueSection.WriteInt64(Me._value.Ticks)
                End If
                ' Writes the closing 0xFF marker.
                valueSection.Close()
            End With
        End Sub

        ''' <summary>
        ''' Gets the operator that is used in the relational expression.
        ''' </summary>
        Public ReadOnly Property [Operator] As DateOperator
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Me._operator
            End Get
        End Property

        ''' <summary>
        ''' Gets the date value.
        ''' </summary>
        Public ReadOnly Property Value As DateTime
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' In offset mode the date is recomputed on every read, so two reads can differ.
                ' The local time of day is kept: an offset of 3 gives now plus 72 hours, and -1
                ' gives the same time one day earlier.
                If Me.ValueToday Then
                    Dim value_Today As DateTime = DateTime.Now
                    Return value_Today.AddDays(Me.ValueTodayOffset)
                Else
                    Return Me._value
                End If
            End Get
        End Property

        ''' <summary>
        ''' True, if the ValueTodayOffset is set.
        ''' </summary>
        Public ReadOnly Property ValueToday As Boolean
            Get
                Return Me._usesValueToday
            End Get
        End Property

        ''' <summary>
        ''' Gets an offset for the value is set when its needed.
        ''' When the value is needed, it is set to DateTime.Now + Offset.
        ''' </summary>
        Public ReadOnly Property ValueTodayOffset As Int32
            Get
                Return Me._valueTodayOffset
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of the value ColumnType.Date.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType As ColumnType
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return ColumnType.Date
            End Get
        End Property

        ''' <summary>
        ''' Tests whether the specified query item object is of the same value.
        ''' </summary>
        ''' <param name="other">The query item object to test.</param>
        ''' <returns>True, if the object is identical, false otherwise.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Function EqualsInternal(ByVal other As QueryItemBase) As Boolean
            Dim equals As Boolean

            ' TypeOf also matches subclasses of DateValueQueryItem.
            If TypeOf other Is DateValueQueryItem Then
                Dim q = DirectCast(other, DateValueQueryItem)
                ' Column identities are not compared here. Each branch returns False as soon as
                ' one field differs.
                If Me._operator <> q._operator Then
                    equals = False
                ElseIf Me._value <> q._value Then
                    equals = False
                ElseIf Me._usesValueToday <> q.ValueToday Then
                    equals = False
                Else
                    equals = Me._valueTodayOffset = q._valueTodayOffset
                End If
            Else
                equals = False
            End If

            Return equals
        End Function

        ''' <summary>
        ''' Creates an exact copy of this object.
        ''' </summary>
        ''' <returns>The copy of this object.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Overrides Function Clone() As QueryItemBase
            ' The copy takes the same mode. An offset copy keeps following the current date
            ' instead of freezing today's value.
            If Me.ValueToday Then
                Return New DateValueQueryItem(Me.ColumnIdentities, Me._operator, Me._valueTodayOffset)
            Else
                Return New DateValueQueryItem(Me.ColumnIdentities, Me._operator, Me._value)
            End If
        End Function
    End Class
End Namespace
