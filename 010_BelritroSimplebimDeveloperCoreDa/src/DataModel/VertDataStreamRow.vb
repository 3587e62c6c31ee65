Imports System.IO

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>
    ''' Abstract base class for one Row object. It contains of cells for each column of the line. 
    ''' </summary>
    ''' <remarks>This abstract base class is used for a '<see cref="StreamTable">VertDataStreamTable</see>' and contains
    ''' all necessary data to access the data from a stream where the table data is stored. In opposite to a
    ''' Specialized_Row the cell values of this class are stored in an binary data stream because of the RAM utilise thing. 
    ''' </remarks>
    Public MustInherit Class StreamRow
        Inherits Row

#Region "members"
        ''' <summary>
        ''' Each index entry is a single Int32 offset, so entries are 4 bytes apart.
        ''' </summary>
        Protected Const LengthOfIndexEntry As Integer = 4
        Private m_BlockStart As Long
#End Region

#Region "properties"
        ''' <summary>
        ''' Get the reference to the binary reader where the table data is stored.
        ''' </summary>
        ''' <value>The access to this object is used internally</value>
        ''' <returns>A <see cref="BinaryReader">reader</see>/stream to the data file.</returns>
        Protected ReadOnly Property Reader As BinaryReader
            Get
                Return CType(Me.Table, StreamTable).Stream
            End Get
        End Property

        ''' <summary>
        ''' Get the stream position where the data of this row begins.
        ''' </summary>
        Friend ReadOnly Property BlockStart As Long
            Get
                Return m_BlockStart
            End Get
        End Property
#End Region

#Region "constructors"
        ''' <summary>
        ''' Create a new instance of row for a '<see cref="StreamTable">VertDataStreamTable</see>'.
        ''' </summary>
        ''' <param name="table">Table for this row has to be created.</param>
        ''' <param name="keyValue">Key value of the row.</param>
        Protected Sub New(ByVal table As Table, ByVal keyValue As Integer)
            MyBase.New(table, keyValue)
        End Sub
#End Region

#Region "public methods"
#End Region

#Region "protected methods"
        ''' <summary>
        ''' Set position of data reader position to begin of the row data.
        ''' </summary>
        ''' <returns>A filled binary reader</returns>
        Protected Function GetReaderAtRowStart() As BinaryReader
            ' The reader belongs to the table, and every seek moves its position. Reads must
            ' follow the seek directly, with no other row access in between.
            Dim rowReader As BinaryReader = Me.Reader
            rowReader.BaseStream.Seek(m_BlockStart, SeekOrigin.Begin)
            Return rowReader
        End Function

        ''' <summary>
        ''' Set position for data reader at the stream position of this cell information element.
        ''' </summary>
        ''' <param name="columnKeyValue">Index of the column corresponding to the information to access.</param>
        ''' <returns>A filled binary reader</returns>
        Protected Function GetReaderAtCellInfoStart(ByVal columnKeyValue As Integer) As BinaryReader
            Dim position As Integer = CType(Me.Table, StreamTable).GetColumnIndex(columnKeyValue)
            ' -1 means the table has no position for this column key.
            If position <> -1 Then
                Dim cellReader As BinaryReader = Me.Reader
                ' Index entries are packed at the start of the row block in column-position order.
                ' For example, position 3 with BlockStart 1000 gives target 1000 + 4 * 3 = 1012.
                Dim target As Long = m_BlockStart + StreamRow.LengthOfIndexEntry * position
                cellReader.BaseStream.Seek(target, SeekOrigin.Begin)
                Return cellReader
            Else       ' Does not exist
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Set position for data reader at the stream position of this cell.
        ''' </summary>
        ''' <param name="columnKeyValue">Index of the column corresponding to the datafield to access.</param>
        ''' <returns>A filled binary reader</returns>
        Protected Function GetReaderAtCellDataStart(ByVal columnKeyValue As Integer) As BinaryReader
            Dim cellInfoReader As BinaryReader = Me.GetReaderAtCellInfoStart(columnKeyValue)
            If cellInfoReader Is Nothing Then Return Nothing
            ' The index entry holds the cell's field offset, measured from BlockStart rather than
            ' from the start of the stream.
            Dim valuePosition As Integer = Me.Reader.ReadInt32()
            Dim target As Long = m_BlockStart + valuePosition
            cellInfoReader.BaseStream.Seek(target, SeekOrigin.Begin)
            Return cellInfoReader
        End Function
#End Region

#Region "friend methods"
#End Region

#Region "internal methods"
#End Region

#Region "private methods"
        ''' <summary>
        ''' Check whether this row holds data for the given column.
        ''' </summary>
        ''' <param name="columnIndex">Key value of the column to check.</param>
        ''' <returns>True if the cell holds data.</returns>
        Friend Function HasData(ByVal columnIndex As Integer) As Boolean
            Dim column As ColumnBase = Me.Table.Columns.ItemByKeyValue(columnIndex)
            If column Is Nothing Then Return False

            'look for special set of columns
            If (column.ColumnType = ColumnType.ReferencedBy) Then
                'don't show empty lists, so hide empty cell
                Return Me.ReferencedBy(DirectCast(column, ReferencedByColumn)).Count > 0
            End If

            ' Any nonzero entry counts as data here, including a negative status entry.
            Dim cellInfoReader As BinaryReader = Me.GetReaderAtCellInfoStart(columnIndex)
            If cellInfoReader Is Nothing Then Return False
            Return (cellInfoReader.ReadInt32() <> 0)
        End Function

        ''' <summary>
        ''' Get the cell with its <see cref="CellValueBase">value</see> by the given column key value.
        ''' </summary>
        ''' <param name="columnIndex">Key value of requested column</param>
        ''' <returns>Requested cell; a cell with a status if the value is not available.</returns>
        Friend Function GetCell(ByVal columnIndex As Integer) As Cell

            Dim cell As Cell = Nothing
            Dim column As ColumnBase = Me.Table.Columns.ItemByKeyValue(columnIndex)

            If column Is Nothing Then
                ' A column key unknown to the table gives a cell that carries only the row.
                Return New Cell(Me)
            End If

            'look for special set of columns
            If column.ColumnType = ColumnType.ReferencedBy Then
                ' Referenced-by values come from the row's indexer and need no stream read.
                Dim referencedByList As ReferenceValueList = Me.ReferencedBy(DirectCast(column, ReferencedByColumn))
                Return New Cell(referencedByList, Me, column)
            End If

            'goto index entry of the cell
            Dim reader As BinaryReader = Me.GetReaderAtCellInfoStart(columnIndex)
            If reader Is Nothing Then
                Return New Cell(CellStatus.Unavailable, Me, column)
            End If

            ' Zero means no data was stored, a negative value is a CellStatus, and a positive
            ' value is the field offset from BlockStart.
            Dim fieldOffset As Integer = reader.ReadInt32()
            If fieldOffset = 0 Then
                Return New Cell(CellStatus.Unavailable, Me, column)
            ElseIf fieldOffset < 0 Then
                'negative offsets hold the status of the cell
                Return New Cell(CType(fieldOffset, CellStatus), Me, column)
            End If

            'move reader to field start position in file
            reader.BaseStream.Seek(m_BlockStart + fieldOffset, SeekOrigin.Begin)

            Dim valueType As ColumnType = column.ColumnType
            If valueType = ColumnType.Mixed Then
                ' Mixed columns store a leading Int32 type tag in front of each field, so the real
                ' value type is only known after reading it.
                valueType = CType(reader.ReadInt32(), ColumnType)
            End If

            Dim aggregation As AggregationType = column.AggregationType

            Select Case aggregation

                Case AggregationType.Single

                    'assign cell according to column type
                    Select Case valueType

                        Case ColumnType.MeasureValue
                            cell = New Cell(New MeasureValue(reader.ReadDouble()), Me, column)

                        Case ColumnType.String
                            Dim stringKey As Integer = reader.ReadInt32()
                            ' Single strings are stored as a key into the cube's string table.
                            Dim stringValue As New StringValue(Me.Table.Cube.GetStringValue(stringKey))
                            If stringValue IsNot Nothing Then
                                cell = New Cell(stringValue, Me, column)
                            Else
                                cell = New Cell(CellStatus.Failed, Me, column)
                            End If

                        Case ColumnType.Integer
                            cell = New Cell(New IntegerValue(reader.ReadInt32()), Me, column)

                        Case ColumnType.Boolean
                            ' A Boolean field is a single byte.
                            cell = New Cell(New BooleanValue(reader.ReadBoolean()), Me, column)

                        Case ColumnType.Logical
                            ' Logical values are stored as Int32 and cast to LogicalType.
                            cell = New Cell(New LogicalValue(CType(reader.ReadInt32(), LogicalType)), Me, column)

                        Case ColumnType.Reference
                            ' A reference takes 8 bytes: the table key Int32 comes first, then the
                            ' row key Int32.
                            Dim tableKey As New TableKey(reader.ReadInt32())
                            Dim rowKey As New RowKey(reader.ReadInt32())
                            cell = New Cell(New ReferenceValue(tableKey, rowKey), Me, column)

                        Case ColumnType.Double
                            cell = New Cell(New DoubleValue(reader.ReadDouble()), Me, column)

                        Case Else

                    End Select

                Case AggregationType.List

                    ' Every list field begins with an Int32 item count. A count of 0 gives an
                    ' empty list because the loops do not run.
                    Dim itemCount As Integer = reader.ReadInt32()
                    Dim i As Integer

                    'loop to collect cell entries in lists
                    Select Case valueType

                        Case ColumnType.Boolean
                            Dim booleanValueList As New BooleanValueList(itemCount)
                            For i = 1 To itemCount
                                booleanValueList.AddItem(reader.ReadBoolean())
                            Next i
                            cell = New Cell(booleanValueList, Me, column)

                        Case ColumnType.Double
                            Dim doubleValueList As New DoubleValueList(itemCount)
                            For i = 1 To itemCount
                                doubleValueList.AddItem(reader.ReadDouble())
                            Next i
                            cell = New Cell(doubleValueList, Me, column)

                        Case ColumnType.Integer
                            Dim integerValueList As New IntegerValueList(itemCount)
                            For i = 1 To itemCount
                                integerValueList.AddItem(reader.ReadInt32())
                            Next i
                            cell = New Cell(integerValueList, Me, column)

                        Case ColumnType.Logical
                            Dim logicalValueList As New LogicalValueList(itemCount)
                            For i = 1 To itemCount
                                logicalValueList.AddItem(New LogicalValue(CType(reader.ReadInt32(), LogicalType)))
                            Next i
                            cell = New Cell(logicalValueList, Me, column)

                        Case ColumnType.String
                            Dim stringValueList As New StringValueList(itemCount)
                            For i = 1 To itemCount
                                ' Unlike single strings, list strings are stored inline as
                                ' length-prefixed strings, not as dictionary keys.
                                stringValueList.AddItem(reader.ReadString())
                            Next i
                            cell = New Cell(stringValueList, Me, column)

                        Case ColumnType.Reference
                            ' Reference in file: TableKey; RowKey
                            Dim referenceValueList As New ReferenceValueList(itemCount, column.ListType)
                            For i = 1 To itemCount
                                ' The same 8-byte layout as a single reference: table key, then
                                ' row key.
                                Dim tableKey As New TableKey(reader.ReadInt32())
                                Dim rowKey As New RowKey(reader.ReadInt32())
                                referenceValueList.Add(New ReferenceValue(tableKey, rowKey))
                            Next i
                            ' The list is locked only after all items are added, so that AddItem
                            ' calls on the cell's value cannot change it.
                            referenceValueList.SetReadOnlyBehaviour(True)
                            cell = New Cell(referenceValueList, Me, column)

                        Case ColumnType.MeasureValue
                            Dim measureValueList As New MeasureValueList(itemCount)
                            For i = 1 To itemCount
                                measureValueList.AddItem(New MeasureValue(reader.ReadDouble()))
                            Next i
                            cell = New Cell(measureValueList, Me, column)

                        Case Else

                    End Select

                Case Else

            End Select

            ' Only cells decoded from the stream reach the cache. Missing columns, referenced-by
            ' cells and status cells return earlier and are never cached.
            CType(Me.Table, StreamTable).UpdateCellReadBuffer(cell)

            Return cell

        End Function

        ''' <summary>
        ''' Get the number of cells in this row that hold data.
        ''' </summary>
        ''' <returns>Number of columns with a stored cell; referenced-by columns are always counted.</returns>
        Friend ReadOnly Property CellCount As Integer
            Get
                ' Only the seek matters here. The reads below go through Reader and expect it to
                ' stand on the first index entry.
                Me.GetReaderAtRowStart()

                Dim count As Integer = 0
                ' Entries are read one after another, one per column that is not referenced-by.
                ' The enumeration order of the columns must therefore match the order of the
                ' stored index entries.
                For Each column As ColumnBase In Me.Table.Columns
                    If TypeOf column Is ReferencedByColumn Then
                        count += 1
                    ElseIf Me.Reader.ReadInt32() > 0 Then
                        count += 1
                    End If
                Next

                Return count
            End Get
        End Property
#End Region

    End Class

End Namespace
