Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Partial Public MustInherit Class RowCellCollection
    Implements IEnumerable(Of Cell)

#Region "Add cell"

    ''' <summary>
    ''' Add a cell to the row.
    ''' </summary>
    ''' <param name="column"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>Only for internal use - performance.
    ''' </remarks>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function AddUnsafe(column As ColumnBase, value As DateTimeValue, typeName As String) As Cell

        ' create the cell
        Dim cell = New Cell(value, Parent, column)

        ' only if a type name is given
        If Not String.IsNullOrEmpty(typeName) Then

            ' mark the cell as one of the type
            cell.SetTypeName(typeName)

        End If

        ' update the references of the cell
        SetCell(cell, False)

        ' Unlike Add, no column type or aggregation check is made, so the caller must supply a
        ' matching column.
        Return cell

    End Function

    ''' <summary>
    ''' Add a cell to the row with a specific column key.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function Add(key As ColumnKey, value As TimeOfDayValue) As Cell

        ' A Nothing type name means SetType is never called for this cell.
        Return Add(key, value, Nothing)

    End Function



    ''' <summary>
    ''' Add a cell to the row containing a time of day value.
    ''' </summary>
    ''' <param name="column"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function AddUnsafe(column As ColumnBase, value As TimeOfDayValue) As Cell

        ' A Nothing type name means SetType is never called for this cell.
        Return AddUnsafe(column, value, Nothing)

    End Function

    ''' <summary>
    ''' Add a cell to the row containing a time of day value.
    ''' </summary>
    ''' <param name="column"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function AddUnsafe(column As ColumnBase, value As TimeOfDayValue, typeName As String) As Cell

        ' create the cell
        Dim cell = New Cell(value, Parent, column)

        ' only if a type name is given
        If Not String.IsNullOrEmpty(typeName) Then

            ' mark the cell as one of the type
            cell.SetTypeName(typeName)

        End If

        ' update the references of the cell
        SetCell(cell, False)

        Return cell

    End Function


    ''' <summary>
    ''' Read a cell from the stream and add it to the row.
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <param name="columnIndex"></param>
    ''' <param name="firstFlag"></param>
    ''' <param name="secondFlag"></param>
    ''' <param name="thirdFlag"></param>
    ''' <param name="typeName"></param>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Function LoadValue(reader As StreamSectionReader, columnIndex As Integer, firstFlag As Boolean, secondFlag As Boolean, thirdFlag As Boolean, typeName As String) As Cell

        ' declare values available in most cases
        Dim cell As Cell = Nothing
        Dim typeCode As StreamFieldTypeCode
        Dim count As Integer
        Dim index As Integer

        ' different types of the list
        Dim booleanList As BooleanValueList
        Dim doubleList As DoubleValueList
        Dim integerList As IntegerValueList
        Dim stringList As StringValueList
        Dim measureValue As MeasureValue
        Dim referenceValue As ReferenceValue
        Dim referenceList As ReferenceValueList
        Dim measureList As MeasureValueList
        Dim logicalValue As LogicalValue
        Dim logicalList As LogicalValueList
        Dim dateValue As DateValue
        Dim dateTimeValue As DateTimeValue
        Dim timeOfDayValue As TimeOfDayValue
        Dim timeOfDayList As TimeOfDayValueList
        Dim referenceSet As Integer
        Dim referenceId As Integer
        Dim bytes As ContiguousByteArray
        Dim column As ColumnBase
        Dim dateData As Date
        Dim dateTimeData As Date
        Dim timeData As Date
        Dim timeText As String

        ' determine the column that we are using as context
        column = Me.Parent.Table.Columns.ItemByKeyValue(columnIndex)

        ' read the type of the value
        typeCode = CType(reader.ReadByte(), StreamFieldTypeCode)

        ' handle each type of cell
        Select Case typeCode

            Case StreamFieldTypeCode.Boolean
                cell = AddUnsafe(column, reader.ReadBoolean(), typeName)

            Case StreamFieldTypeCode.BooleanList

                ' read the values of the list
                count = reader.ReadInt32()
                booleanList = New BooleanValueList
                For index = 1 To count
                    booleanList.AddItem(reader.ReadBoolean())
                Next
                cell = AddUnsafe(column, booleanList, typeName)

            Case StreamFieldTypeCode.Double
                cell = AddUnsafe(column, reader.ReadDouble(), typeName)

            Case StreamFieldTypeCode.DoubleList

                ' read the values of the list
                count = reader.ReadInt32()
                doubleList = New DoubleValueList
                For index = 1 To count
                    doubleList.AddItem(reader.ReadDouble())
                Next
                cell = AddUnsafe(column, doubleList, typeName)

            Case StreamFieldTypeCode.Integer
                cell = AddUnsafe(column, reader.ReadInt32(), typeName)

            Case StreamFieldTypeCode.IntegerList

                ' read the values of the list
                count = reader.ReadInt32()
                integerList = New IntegerValueList
                For index = 1 To count
                    integerList.AddItem(reader.ReadInt32())
                Next
                cell = AddUnsafe(column, integerList, typeName)

            Case StreamFieldTypeCode.Measure

                ' get the measure
                measureValue = New MeasureValue(reader.ReadDouble())
                cell = AddUnsafe(column, measureValue, typeName)

            Case StreamFieldTypeCode.MeasureList

                ' read the measure of each element
                count = reader.ReadInt32()
                measureList = New MeasureValueList
                For index = 1 To count
                    measureValue = New MeasureValue(reader.ReadDouble())
                    measureList.AddItem(measureValue)
                Next
                cell = AddUnsafe(column, measureList, typeName)

            Case StreamFieldTypeCode.Reference

                ' resolve the referenced element
                referenceSet = reader.ReadInt32()
                referenceId = reader.ReadInt32()
                referenceValue = Nothing
                ' Both Int32 fields are read before resolution is tried, so the stream stays
                ' aligned even when the reference cannot be resolved. In that case no cell is
                ' added and Nothing is returned.
                If TryGetReferenceValue(referenceSet, referenceId, firstFlag, secondFlag, thirdFlag, referenceValue) Then
                    cell = AddUnsafe(column, referenceValue, typeName)
                Else
                    cell = Nothing
                End If

            Case StreamFieldTypeCode.ReferenceList

                ' resolve the referenced elements, skipping those not found
                count = reader.ReadInt32()
                referenceList = New ReferenceValueList()
                ' Every set/id pair is read, but unresolved ones are dropped, so the list can hold
                ' fewer than count entries. With count 3 and one miss, the cell holds 2
                ' references.
                For index = 1 To count
                    referenceSet = reader.ReadInt32()
                    referenceId = reader.ReadInt32()
                    referenceValue = Nothing
                    If TryGetReferenceValue(referenceSet, referenceId, firstFlag, secondFlag, thirdFlag, referenceValue) Then
                        referenceList.Add(referenceValue)
                    End If
                Next
                cell = AddUnsafe(column, referenceList, typeName)

            Case StreamFieldTypeCode.String
                cell = AddUnsafe(column, reader.ReadCachedString(), typeName)

            Case StreamFieldTypeCode.StringList

                ' read the values of the list
                count = reader.ReadInt32()
                stringList = New StringValueList
                For index = 1 To count
                    stringList.AddItem(reader.ReadString())
                Next
                cell = AddUnsafe(column, stringList, typeName)

            Case StreamFieldTypeCode.Logical
                ' The Int32 is cast straight to LogicalType, the same way as the list elements
                ' below.
                cell = AddUnsafe(column, CType(reader.ReadInt32(), LogicalType), typeName)

            Case StreamFieldTypeCode.LogicalList

                ' read the values of the list
                count = reader.ReadInt32()
                logicalList = New LogicalValueList
                For index = 1 To count
                    logicalValue = New LogicalValue(CType(reader.ReadInt32(), LogicalType))
                    logicalList.AddItem(logicalValue)
                Next
                cell = AddUnsafe(column, logicalList, typeName)

            Case StreamFieldTypeCode.ByteArray
                ' The byte array reads its own layout from the reader, so the stream position
                ' after this depends on that constructor.
                bytes = New ContiguousByteArray(reader)
                cell = AddUnsafe(column, bytes, typeName)

            Case StreamFieldTypeCode.Date
                ' The Int64 is a tick count, and New Date throws when it is outside the Date
                ' range. For example, 0 gives midnight on 1 January 0001 and 864000000000 gives
                ' one day later.
                dateData = New Date(reader.ReadInt64())
                dateValue = New DateValue(dateData)
                cell = AddUnsafe(column, dateValue, typeName)

            Case StreamFieldTypeCode.DateTime
                dateTimeData = New Date(reader.ReadInt64())
                dateTimeValue = New DateTimeValue(dateTimeData)
                cell = AddUnsafe(column, dateTimeValue, typeName)

            Case StreamFieldTypeCode.TimeOfDay
                ' The ticks come first and are followed by the time zone text, as
                ' TimeOfDayValue.AppendToStreamSection writes them.
                timeData = New Date(reader.ReadInt64())
                timeText = reader.ReadString()
                timeOfDayValue = New TimeOfDayValue(New TimeOfDay(timeData.Hour, timeData.Minute, timeData.Second, timeData.Millisecond.ToString("000"), timeText))
                cell = AddUnsafe(column, timeOfDayValue, typeName)

            Case StreamFieldTypeCode.TimeOfDayList

                ' read the values of the list, each as a single TimeOfDay above
                count = reader.ReadInt32()
                timeOfDayList = New TimeOfDayValueList(Nothing)
                For index = 1 To count
                    timeData = New Date(reader.ReadInt64())
                    timeText = reader.ReadString()
                    timeOfDayList.AddItem(New TimeOfDayValue(New TimeOfDay(timeData.Hour, timeData.Minute, timeData.Second, timeData.Millisecond.ToString("000"), timeText)))
                Next
                cell = AddUnsafe(column, timeOfDayList, typeName)

            ' An unknown code reads nothing past the type byte and adds no cell.
            Case Else

                ' other types are not read as cells
                cell = Nothing

        End Select

        ' Nothing here means no cell was added, either because a reference was unresolved or
        ' because the type code is not handled.
        Return cell

    End Function

#End Region

End Class
End Namespace
