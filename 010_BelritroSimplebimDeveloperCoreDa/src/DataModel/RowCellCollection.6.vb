Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

#Region "Add"
        ''' <summary>
        ''' The type name is set on the cell before it is added, so the cell joins the row already
        ''' named.
        ''' </summary>
        Public Function Add(key As Identification.ColumnKey, value As CellValues.TimeOfDayValue, typeName As String) As Cell
            Dim c As Cell, col As ColumnBase

            If value Is Nothing Then Throw New ArgumentException("key cannot be null.")
            ' The column is found by the key's Value, so a key that matches no column fails here
            ' before any cell is made.
            col = Me.Parent.Columns(key.Value)

            ' A Mixed column takes a time-of-day value as well as a TimeOfDay column.
            If col.ColumnType = ColumnType.TimeOfDay Or col.ColumnType = ColumnType.Mixed Then
                ' Only single-value aggregation is allowed. A time-of-day cell holds one value,
                ' not a list.
                If col.AggregationType = AggregationType.Single Then
                    c = New Cell(value, Me.Parent, col)
                Else
                    Throw New ArgumentException(String.Format("Cannot add TimeOfDayValue to column '{0}'.", col.AggregationType.ToString()))
                End If
            Else
                Throw New ArgumentException(String.Format("Cannot add TimeOfDayValue to column of type '{0}'.", col.ColumnType))
            End If

            'set the type name
            If Not typeName = Nothing Then Me.SetCellTypeName(c, typeName)

            'add the cell
            Me.AddCell(c, True)

            'return the cell
            Return c

        End Function
#End Region

#Region "Deserialization"
        ''' <summary>
        ''' The layer flags are only passed on to reference lookups. layerName becomes the type name
        ''' of every cell made here.
        ''' </summary>
        Friend Function Deserialize(reader As StreamSectionReader, columnIndex As Integer, layer1 As Boolean, layer2 As Boolean, layer3 As Boolean, layerName As String) As Cell
            Dim x As Integer, col As ColumnBase

            'find column
            col = Me.Parent.Columns(columnIndex)

            'read column values
            Dim c As Cell
            Dim typeCode As ColumnBase.DataTypeCode
            Dim refIndex1 As Integer, refIndex2 As Integer
            Dim listOfBooleans As CellValues.BooleanValueList
            Dim listOfDoubles As CellValues.DoubleValueList
            Dim listOfIntegers As CellValues.IntegerValueList
            Dim listOfStrings As CellValues.StringValueList
            Dim singleMeasure As CellValues.MeasureValue
            Dim singleReference As CellValues.ReferenceValue
            Dim listOfReferences As CellValues.ReferenceValueList
            Dim listOfMeasures As CellValues.MeasureValueList
            Dim singleLogical As CellValues.LogicalValue
            Dim listOfLogicals As CellValues.LogicalValueList
            Dim singleDate As CellValues.DateValue
            Dim singleDateTime As CellValues.DateTimeValue
            Dim singleTimeOfDay As CellValues.TimeOfDayValue

            Dim valCount As Integer
            Dim d1 As Date, d2 As Date, d3 As Date, t1 As String
            Dim bytes As ContiguousByteArray

            'interpret type
            typeCode = CType(reader.ReadByte(), ColumnBase.DataTypeCode)
            ' The type byte decides how many fields follow and in what order. Each case must read
            ' exactly what the writer wrote for that code, or every later cell is misread.
            Select Case typeCode
                Case ColumnBase.DataTypeCode.SingleBoolean
                    c = Me.AddUnsafe(col, reader.ReadBoolean(), layerName)
                Case ColumnBase.DataTypeCode.ListOfBooleans
                    valCount = reader.ReadInt32()
                    listOfBooleans = New CellValues.BooleanValueList()
                    ' A count of zero or less runs no iterations and yields an empty list, which
                    ' is still added as a cell.
                    For x = 1 To valCount
                        listOfBooleans.Add(reader.ReadBoolean())
                    Next
                    c = Me.AddUnsafe(col, listOfBooleans, layerName)
                Case ColumnBase.DataTypeCode.SingleDouble
                    c = Me.AddUnsafe(col, reader.ReadDouble(), layerName)
                Case ColumnBase.DataTypeCode.ListOfDoubles
                    valCount = reader.ReadInt32()
                    listOfDoubles = New CellValues.DoubleValueList()
                    For x = 1 To valCount
                        listOfDoubles.Add(reader.ReadDouble())
                    Next
                    c = Me.AddUnsafe(col, listOfDoubles, layerName)
                Case ColumnBase.DataTypeCode.SingleInteger
                    c = Me.AddUnsafe(col, reader.ReadInt32(), layerName)
                Case ColumnBase.DataTypeCode.ListOfIntegers
                    valCount = reader.ReadInt32()
                    listOfIntegers = New CellValues.IntegerValueList()
                    For x = 1 To valCount
                        listOfIntegers.Add(reader.ReadInt32())
                    Next
                    c = Me.AddUnsafe(col, listOfIntegers, layerName)
                Case ColumnBase.DataTypeCode.SingleMeasure
                    singleMeasure = New CellValues.MeasureValue(reader.ReadDouble())
                    c = Me.AddUnsafe(col, singleMeasure, layerName)
                Case ColumnBase.DataTypeCode.ListOfMeasures
                    valCount = reader.ReadInt32()
                    listOfMeasures = New CellValues.MeasureValueList()
                    For x = 1 To valCount
                        singleMeasure = New CellValues.MeasureValue(reader.ReadDouble())
                        listOfMeasures.Add(singleMeasure)
                    Next
                    c = Me.AddUnsafe(col, listOfMeasures, layerName)
                Case ColumnBase.DataTypeCode.SingleReference
                    refIndex1 = reader.ReadInt32()
                    refIndex2 = reader.ReadInt32()
                    singleReference = Nothing
                    ' Both indices are read before the lookup, so an unresolved reference still
                    ' consumes its eight bytes and the stream stays aligned for the next cell.
                    ' When the lookup fails, no cell is added and Nothing is returned.
                    If Me.TryGetReference(refIndex1, refIndex2, layer1, layer2, layer3, singleReference) Then
                        c = Me.AddUnsafe(col, singleReference, layerName)
                    Else
                        c = Nothing
                    End If
                Case ColumnBase.DataTypeCode.ListOfReferences
                    valCount = reader.ReadInt32()
                    ' The list is built with the target column, so the column must be a
                    ' ReferenceColumn or the cast throws.
                    listOfReferences = New CellValues.ReferenceValueList(0, CType(col, ReferenceColumn))
                    For x = 1 To valCount
                        refIndex1 = reader.ReadInt32()
                        refIndex2 = reader.ReadInt32()
                        singleReference = Nothing
                        ' Unresolved entries are left out, so the list can end up shorter than the
                        ' count that was read. Its pairs are still consumed.
                        If Me.TryGetReference(refIndex1, refIndex2, layer1, layer2, layer3, singleReference) Then
                            listOfReferences.Add(singleReference)
                        End If
                    Next
                    c = Me.AddUnsafe(col, listOfReferences, layerName)
                Case ColumnBase.DataTypeCode.SingleString
                    c = Me.AddUnsafe(col, CStr(reader.ReadString()), layerName)
                Case ColumnBase.DataTypeCode.ListOfStrings
                    valCount = reader.ReadInt32()
                    listOfStrings = New CellValues.StringValueList()
                    For x = 1 To valCount
                        listOfStrings.Add(reader.ReadString())
                    Next
                    c = Me.AddUnsafe(col, listOfStrings, layerName)
                Case ColumnBase.DataTypeCode.SingleLogical
                    c = Me.AddUnsafe(col, CType(reader.ReadInt32(), LogicalType), layerName)
                Case ColumnBase.DataTypeCode.ListOfLogicals
                    valCount = reader.ReadInt32()
                    listOfLogicals = New CellValues.LogicalValueList()
                    For x = 1 To valCount
                        singleLogical = New CellValues.LogicalValue(CType(reader.ReadInt32(), LogicalType))
                        listOfLogicals.Add(singleLogical)
                    Next
                    c = Me.AddUnsafe(col, listOfLogicals, layerName)
                Case ColumnBase.DataTypeCode.ByteArray
                    bytes = New ContiguousByteArray(reader)
                    c = Me.AddUnsafe(col, bytes, layerName)
                Case ColumnBase.DataTypeCode.SingleDate
                    d1 = New Date(reader.ReadInt64())
                    singleDate = New CellValues.DateValue(d1)
                    c = Me.AddUnsafe(col, singleDate, layerName)
                Case ColumnBase.DataTypeCode.SingleDateTime
                    d2 = New Date(reader.ReadInt64())
                    singleDateTime = New CellValues.DateTimeValue(d2)
                    c = Me.AddUnsafe(col, singleDateTime, layerName)
                Case ColumnBase.DataTypeCode.SingleTimeOfDay
                    ' The long is a tick count (100-nanosecond units from 0001-01-01). For
                    ' example, 864000000000 ticks is 0001-01-02 00:00. The text follows the ticks
                    ' and must be read second.
                    d3 = New Date(reader.ReadInt64())
                    t1 = CStr(reader.ReadText())
                    singleTimeOfDay = New CellValues.TimeOfDayValue(d3)
                    singleTimeOfDay.SetText(t1)
                    c = Me.AddUnsafe(col, singleTimeOfDay, layerName)
                ' An unknown code reads no payload, adds no cell and returns Nothing.
                Case Else
                    c = Nothing
            End Select

            'return the cell
            Return c

        End Function
#End Region

    End Class
End Namespace
