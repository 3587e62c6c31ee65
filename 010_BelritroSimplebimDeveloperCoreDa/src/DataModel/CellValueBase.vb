' Abstract base for every typed cell value. Subclasses supply the text, data type, aggregation
' type, count, raw value, equality, ordering and stream writing. The base adds the equality
' operators, ordering across data types and one shared reader. Equality and ordering go through
' the subclass overloads Equals(CellValueBase) and CompareToInternal. ReadFromStreamSection builds
' single values or typed lists from a StreamSectionReader, in the layout that
' AppendToStreamSection writes.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Public MustInherit Class CellValueBase
    Implements IComparable(Of CellValueBase)

#Region "HM interface"
    Public MustOverride Overrides Function ToString() As String
    Public MustOverride ReadOnly Property Type As String
    ''' <summary>Get the data type of the cell value.</summary>
    ''' <returns>The <see cref="Columns.ColumnType"/> corresponding to the value type.</returns>
    Public MustOverride ReadOnly Property DataType As ColumnType

#End Region


#Region "Interface between CellValueBase and Cell"
    ''' <summary>Specifies the aggregation type of the value.</summary>
    Public MustOverride ReadOnly Property AggregationType As AggregationType

    ''' <summary>Gets the number of cell values that contributed to this value.</summary>
    ''' <remarks>By default, the value is equal to 1.</remarks>
    Public MustOverride ReadOnly Property Count As Integer

#End Region
    
    ''' <summary>
    ''' Defaults to False, and subclasses that can stand for no value override it.
    ''' </summary>
    Public Overridable ReadOnly Property IsEmpty As Boolean
        Get
            Return False
        End Get
    End Property

#Region "Friend internal methods"

    ''' <summary>
    ''' ReadFromStreamSection below reads this layout back, so any change to what a subclass writes
    ''' here must be matched there. The prefix flag matches that reader's withFieldCode argument.
    ''' </summary>
    Friend MustOverride Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)

    Friend MustOverride Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)

    ''' <summary>Gets the internal value.</summary>
    Friend MustOverride ReadOnly Property ValueInternal As Object

#End Region

    Protected Sub New()
    End Sub


#Region "Equality"
    Public MustOverride Overloads Function Equals(other As CellValueBase) As Boolean

    ''' <summary>
    ''' Returns Nothing unless a subclass gives its value a numeric reading.
    ''' </summary>
    Public Overridable Function ToDouble() As Double?
        Return Nothing
    End Function

    ''' <summary>
    ''' Two Nothing operands are equal, and Nothing on the left never equals a value. Otherwise the
    ''' left operand's Equals(CellValueBase) decides, so that overload must handle a Nothing right
    ''' operand itself.
    ''' </summary>
    Public Shared Operator =(left As CellValueBase, right As CellValueBase) As Boolean
        If left Is Nothing Then Return right Is Nothing
        Return left.Equals(right)
    End Operator

    Public Shared Operator <>(left As CellValueBase, right As CellValueBase) As Boolean
        Return Not (left = right)
    End Operator

    ''' <summary>
    ''' Any argument that is not a CellValueBase gives False, including Nothing. A match is handed
    ''' to the typed overload.
    ''' </summary>
    Public Overrides Function Equals(other As Object) As Boolean
        If TypeOf other Is CellValueBase Then
            Return Equals(DirectCast(other, CellValueBase))
        Else
            Return False
        End If
    End Function

#End Region

#Region "Comparison"
    Public MustOverride Function CompareToInternal(other As CellValueBase) As Integer
    ''' <summary>
    ''' Values of different data types are ordered by the numeric order of their ColumnType members,
    ''' so sorting a mixed set groups it by type first. Only values of the same type reach
    ''' CompareToInternal.
    ''' </summary>
    Public Function CompareTo(other As CellValueBase) As Integer Implements IComparable(Of CellValueBase).CompareTo
        If Me.DataType = other.DataType Then
            Return Me.CompareToInternal(other)
        Else
            Return CType(Me.DataType, [Enum]).CompareTo(other.DataType)
        End If
    End Function

    ''' <summary>
    ''' Reads one value as AppendToStreamSection writes it (RowGroupPropertyDefinition's default value):
    ''' the data type and aggregation type choose the layout; withFieldCode skips the code byte first.
    ''' References are read past but give Nothing, as no table is at hand to resolve them.
    ''' </summary>
    Friend Shared Function ReadFromStreamSection(reader As StreamSectionReader, dataType As ColumnType, aggregationType As AggregationType, withFieldCode As Boolean) As CellValueBase
        ' The field code byte is consumed and discarded.
        If withFieldCode Then reader.ReadByte()
        ' A list carries an Int32 element count before its items. Any other aggregation holds
        ' exactly one item, so a single Double reads just 8 bytes after the optional code byte.
        Dim count As Integer = If(aggregationType = AggregationType.List, reader.ReadInt32(), 1)
        Dim items As New List(Of CellValueBase)(count)
        For index = 1 To count
            Select Case dataType
                Case ColumnType.Boolean : items.Add(New BooleanValue(reader.ReadBoolean()))
                Case ColumnType.Double : items.Add(New DoubleValue(reader.ReadDouble()))
                Case ColumnType.MeasureValue : items.Add(New MeasureValue(reader.ReadDouble()))
                Case ColumnType.Integer : items.Add(New IntegerValue(reader.ReadInt32()))
                Case ColumnType.Logical : items.Add(New LogicalValue(CType(reader.ReadInt32(), LogicalType)))
                ' List items are read as plain strings, while a single value goes through the
                ' reader's cached-string path.
                Case ColumnType.String : items.Add(New StringValue(If(aggregationType = AggregationType.List, reader.ReadString(), reader.ReadCachedString())))
                Case ColumnType.Binary : items.Add(New BinaryValue(New Collections.ContiguousByteArray(reader)))
                Case ColumnType.Date : items.Add(New DateValue(New Date(reader.ReadInt64())))
                Case ColumnType.DateTime : items.Add(New DateTimeValue(New Date(reader.ReadInt64())))
                Case ColumnType.TimeOfDay
                    Dim time As New Date(reader.ReadInt64())
                    ' Milliseconds are passed as three-digit text, so 7 ms becomes "007". A second
                    ' string follows the ticks in the stream.
                    items.Add(New TimeOfDayValue(New TimeOfDay(time.Hour, time.Minute, time.Second, time.Millisecond.ToString("000"), reader.ReadString())))
                Case ColumnType.Reference
                    ' A list reference takes one Int64 and a single reference takes two Int32
                    ' values. Both are read to keep the reader aligned, but no item is added, so
                    ' the result is Nothing.
                    If aggregationType = AggregationType.List Then reader.ReadInt64() Else reader.ReadInt32() : reader.ReadInt32()
                Case Else
                    ' An unrecognised data type returns at once, and the reader stays partway
                    ' through the value.
                    Return Nothing
            End Select
        Next
        ' A non-list aggregation returns its one item, or Nothing when no item was built, as for
        ' references.
        If aggregationType <> AggregationType.List Then Return If(items.Count = 0, Nothing, items(0))
        ' Each list type is rebuilt from the parsed items, and data types with no case here give
        ' Nothing.
        Select Case dataType
            Case ColumnType.Boolean : Dim list As New BooleanValueList : For Each item As BooleanValue In items : list.AddItem(item.Value) : Next : Return list
            Case ColumnType.Double : Dim list As New DoubleValueList : For Each item As DoubleValue In items : list.AddItem(item.Value) : Next : Return list
            Case ColumnType.MeasureValue : Dim list As New MeasureValueList : For Each item As MeasureValue In items : list.AddItem(item) : Next : Return list
            Case ColumnType.Integer : Dim list As New IntegerValueList : For Each item As IntegerValue In items : list.AddItem(item.Value) : Next : Return list
            Case ColumnType.Logical : Dim list As New LogicalValueList : For Each item As LogicalValue In items : list.AddItem(item) : Next : Return list
            Case ColumnType.String : Dim list As New StringValueList : For Each item As StringValue In items : list.AddItem(item.Value) : Next : Return list
            Case ColumnType.TimeOfDay : Return New TimeOfDayValueList(items.Cast(Of TimeOfDayValue)())
            Case Else : Return Nothing
        End Select
    End Function

#End Region

End Class
End Namespace
