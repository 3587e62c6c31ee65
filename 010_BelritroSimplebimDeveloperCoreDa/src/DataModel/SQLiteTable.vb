Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel

    ''' <summary>
    ''' Represents a table object using a SQLiteDatabase.
    ''' </summary>
    Public NotInheritable Class SQLiteTable
        Inherits DatabaseTable

        Private oRows As SQLiteTableRowCollection
        Private oCellEngine As ChainedDictionary(Of CellKey, String)
        Private oCellStatusEngine As ChainedDictionary(Of CellKey, CellStatus)
        Private oColumnTypeEngine As ChainedDictionary(Of CellKey, ColumnType)

#Region "Initiators"
        Private Sub Init()

            'Create the row collection
            Me.oRows = New SQLiteTableRowCollection(Me)

            'Initialize the columns
            Me.Columns.Init()

            'Initialize the engine
            Me.oCellEngine = New ChainedDictionary(Of CellKey, String)               'Stores the type names of the cells
            Me.oCellStatusEngine = New ChainedDictionary(Of CellKey, CellStatus)     'Stores the status of the cells
            Me.oColumnTypeEngine = New ChainedDictionary(Of CellKey, ColumnType)     'Stores the column type of the cells

        End Sub
#End Region

#Region "Responders"
        ''' <summary>
        ''' Returns the logic value whether the table contains rows.
        ''' </summary>
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Me.oRows.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' Returns the rows of the table.
        ''' </summary>
        Public Overrides ReadOnly Property Rows As TableRowCollection
            Get
                Return Me.oRows
            End Get
        End Property
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns the type of the table.
        ''' </summary>
        Public Overrides ReadOnly Property TableType As TableType
            Get
                Return DataModel.TableType.SQLite
            End Get
        End Property
#End Region

#Region "Events"
        ''' <summary>
        ''' ReferencedBy columns are never added to the database.
        ''' </summary>
        Friend Overrides Sub ColumnAdded(ByVal item As ColumnBase)
            'Handle adding the column to the database
            If item.ColumnType <> ColumnType.ReferencedBy Then Me.AddColumn(item)
        End Sub

        ''' <summary>
        ''' Fills a table row with the cells read from the database.
        ''' </summary>
        ''' <param name="e"></param>
        Friend Sub FillRowCells(ByVal e As DatabaseTempRowCellCollection)

            'Declare a variable to hold the row
            Dim oRow As Row
            Dim bNewRow As Boolean
            Dim bAddingNewCellsOnly As Boolean

            'Create a struct to hold the cells to be added
            Dim colAddedCells As List(Of Cell)

            ' Without a row the cells have nowhere to go, so one is created. It is attached to the
            ' collection only after the model and views are updated, and every later cast to
            ' SQLiteRow relies on this attachment.
            If e.Row Is Nothing Then

                'Create a new row
                oRow = DirectCast(Me.Rows, SQLiteTableRowCollection).AddNewRow()

                'Update the model
                Me.Model.E1r7yU3QT(oRow.tGGYid2Y3())

                'Load it in the table row collection
                Me.oRows.NotifyModelViews(oRow)

                'Attach the row to the cells
                e.SetRow(DirectCast(oRow, DatabaseRow))
                ' Only a row created here counts as new; RegisterLoadedCells gets this flag.
                bNewRow = True

            End If

            'Store the current state of the row
            bAddingNewCellsOnly = DirectCast(e.Row, SQLiteRow).AddingNewCellsOnly
            ' The previous flag is saved above and restored after registration, so a row that was
            ' already loading keeps its own mode once this fill ends. This applies to an existing
            ' row as well as to a new one.
            DirectCast(e.Row, SQLiteRow).AddingNewCellsOnly = e.NewCellsOnly

            'Copy this collection to a new collection
            colAddedCells = New List(Of Cell)(e.CellCount)

            ' The row is marked as not loaded while its cells are added and marked as loaded again
            ' before RegisterLoadedCells runs, so registration always sees a fully filled row.
            DirectCast(e.Row, SQLiteRow).SetCellsLoaded(False)

            'Create a row object based on the fields
            For Each newcell As DatabaseTempCell In e

                Select Case newcell.Status

                    ' Only available cells carry a value; every other status gets a value-less
                    ' cell holding just that status.
                    Case CellStatus.Available

                        'Create a new cell based on the value
                        Dim c As Cell = e.Row.Cells.Add(newcell.ColumnKey, DirectCast(newcell.Value, CellValueBase))

                        'Check if the column contains data of several types
                        If newcell.ColumnIsMixed Then

                            'Track the column type
                            Me.SetCellColumnType(c, e.NewCellsOnly)

                        End If

                        'Set the type name
                        If Not String.IsNullOrEmpty(newcell.TypeName) Then
                            ' The type name is forced and then copied into the type name store, so
                            ' HasCellText and GetCellText find it for this cell key.
                            c.ForceSetTypeName(newcell.TypeName)
                            Me.SetCellText(c)
                        End If

                        'Add the newly created cell to the collection
                        colAddedCells.Add(c)

                    ' Unavailable cells are neither added to the row nor registered.
                    Case CellStatus.Unavailable

                        'Skip the cell

                    Case Else

                        'Add a new cell with the status
                        colAddedCells.Add(e.Row.Cells.Add(newcell.ColumnKey, newcell.Status))

                End Select

            Next

            'Set the written flag to true
            DirectCast(e.Row, SQLiteRow).SetCellsLoaded(True)

            RegisterLoadedCells(colAddedCells, DirectCast(e.Row, SQLiteRow), bNewRow)

            'Restore the state of the row
            DirectCast(e.Row, SQLiteRow).AddingNewCellsOnly = bAddingNewCellsOnly

        End Sub
#End Region

#Region "Methods"

#Region "Add"
        Friend Overrides Function TryGetRow(ByVal rowKeyValue As Integer, ByRef item As Row) As Boolean

            Dim oRow As SQLiteRow = Nothing

            ' On a miss, item keeps whatever value the caller passed in.
            If Me.oRows.TryGetRow(rowKeyValue, oRow) Then
                item = oRow
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Function TryGetRow(ByVal key As RowKey, ByRef item As Row) As Boolean
            Return Me.TryGetRow(key.Value, item)
        End Function
#End Region

#Region "Send"

        Friend Function HasCellText(ByVal key As CellKey) As Boolean
            Return oCellEngine.ContainsKey(key)
        End Function

        Friend Sub SetCellText(ByVal e As Cell)

            ' An existing entry is overwritten, so a cell key keeps only its latest type name.
            If oCellEngine.ContainsKey(e.Key) Then
                oCellEngine(e.Key) = e.TypeName
            Else
                oCellEngine.Add(e.Key, e.TypeName)
            End If

        End Sub

        ''' <summary>
        ''' If there is no stored entry, the cell's type name is left unchanged.
        ''' </summary>
        Friend Sub GetCellText(ByVal e As Cell)

            'Declare an engine variable
            Dim sEngine As String = Nothing

            'Write an existing value
            If oCellEngine.TryGetValue(e.Key, sEngine) = True Then e.ForceSetTypeName(sEngine)

        End Sub


        Friend Sub AddCellStatus(ByVal e As Cell)
            ' Adds without checking for an existing entry for this key.
            oCellStatusEngine.Add(e.Key, e.Status)
        End Sub

        Friend Function TryGetCellStatus(ByVal e As CellKey, ByRef o As CellStatus) As Boolean
            Return oCellStatusEngine.TryGetValue(e, o)
        End Function

        Friend Function RemoveCellStatus(ByVal e As Cell) As Boolean
            Return oCellStatusEngine.Remove(e.Key)
        End Function

        ''' <summary>
        ''' When ReadingCompleted is true the entry is added, otherwise it is assigned through the
        ''' indexer. Cells that are not available are stored as Unknown, because they have no value
        ''' to take a data type from.
        ''' </summary>
        Friend Sub SetCellColumnType(ByVal e As Cell, ByVal ReadingCompleted As Boolean)

            'Add a new value to the dictionary
            If ReadingCompleted Then

                If e.Status = CellStatus.Available Then

                    'Store the column type of each cell since it can vary
                    oColumnTypeEngine.Add(e.Key, e.Value.DataType)

                Else

                    oColumnTypeEngine.Add(e.Key, ColumnType.Unknown)

                End If

            Else

                If e.Status = CellStatus.Available Then

                    oColumnTypeEngine(e.Key) = e.Value.DataType   'Store the data type in the dictionary

                Else

                    oColumnTypeEngine(e.Key) = ColumnType.Unknown

                End If

            End If

        End Sub

        Friend Sub RemoveCellColumnType(ByVal e As Cell)
            oColumnTypeEngine.Remove(e.Key)
        End Sub

        Friend Function TryGetCellColumnType(ByVal e As CellKey, ByRef o As ColumnType) As Boolean
            Return oColumnTypeEngine.TryGetValue(e, o)
        End Function

#End Region

#Region "Get Cell Enumerator"
        Friend Overrides Function GetColumnCellEnumerator(ByVal column As ColumnBase) As IEnumerator(Of Cell)
            Return New SQLiteColumnCellEnumerator(column)
        End Function
#End Region

#Region "Get referencing cells"
        Friend Function GetColumnCells(ByVal e As ColumnBase) As ChainedHashSet(Of Cell)
            Return GetReferencedByCollection(e)
        End Function
#End Region

#End Region

    End Class

End Namespace
