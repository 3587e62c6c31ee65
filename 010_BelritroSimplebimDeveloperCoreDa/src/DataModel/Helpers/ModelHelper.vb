Option Strict On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel.Helpers
    ''' <summary>
    ''' Represents a helper class for working with model values.
    ''' </summary>
    Public NotInheritable Class ModelHelper

#Region "Declarations"
        ''' <summary>
        ''' The model on which the helper operates.
        ''' </summary>
        Private m_Model As Model

        Private m_IsDisposed As Boolean
#End Region

#Region "Construction"
        ''' <summary>
        ''' Only code in the same assembly creates helpers. The model is stored without a null
        ''' check.
        ''' </summary>
        Friend Sub New(model As Model)
            Me.m_Model = model
        End Sub
#End Region

#Region "Data access"
        ''' <summary>
        ''' Tries to get the table that is referenced.
        ''' </summary>
        ''' <param name="reference">The reference value.</param>
        ''' <param name="table">When the method returns, contains the element which has been found.</param>
        ''' <returns>Returns true, if the table is contained, else false.</returns>
        Public Function TryGetTable(reference As ReferenceValue, ByRef table As Table) As Boolean
            Me.ThrowExceptionIfDisposed()
            ' Returning Nothing from a Boolean function yields False, so a null reference gives
            ' False and leaves table unchanged.
            If reference Is Nothing Then
                Return Nothing
            Else
                Return Me.TryGetTable(reference.TableKeyValue, table)
            End If
        End Function

        ''' <summary>
        ''' Tries to get the table of the column with the specified key.
        ''' </summary>
        ''' <param name="key">The cell key.</param>
        ''' <param name="table">When the method returns, contains the element that has been found.</param>
        ''' <returns>Returns true, if the table is contained, else false.</returns>
        Public Function TryGetTable(key As CellKey, ByRef table As Table) As Boolean
            Me.ThrowExceptionIfDisposed()
            Dim item As ColumnBase = Nothing
            ' The table is taken from the column found for the cell key's column key value. On a
            ' miss, table is left unchanged.
            If Not (Me.m_Model.Tables.TryGetColumn(key.ColumnKeyValue, item)) Then
                Return False
            Else
                table = item.Table
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the table with specified key.
        ''' </summary>
        ''' <param name="tableKeyValue">The table key value.</param>
        ''' <param name="table">When the method returns, contains the element that has been found.</param>
        ''' <returns>Returns true, if the table is contained, else false.</returns>
        Friend Function TryGetTable(tableKeyValue As Integer, ByRef table As Table) As Boolean
            Me.ThrowExceptionIfDisposed()
            ' A missing table is detected by a Nothing result from the indexer, and table is then
            ' left unchanged.
            Dim result As Table = Me.m_Model.Tables(tableKeyValue)
            If result Is Nothing Then
                Return False
            Else
                table = result
                Return True
            End If
        End Function


        ''' <summary>
        ''' Gets the table row that is referenced.
        ''' </summary>
        ''' <param name="reference">The reference value.</param>
        ''' <returns>Returns the row or Nothing, if the row is not found.</returns>
        Public Function GetTableRow(reference As ReferenceValue) As Row
            Me.ThrowExceptionIfDisposed()
            If reference Is Nothing Then
                Return Nothing
            End If
            ' A null reference gives Nothing rather than an exception.
            Return Me.GetTableRow(reference.TableKeyValue, reference.RowKeyValue)
        End Function

        Friend Function GetTableRow(tableKeyValue As Integer, rowKeyValue As Integer) As Row
            Me.ThrowExceptionIfDisposed()
            Dim foundTable As Table = Me.m_Model.Tables(tableKeyValue)
            Dim result As Row = Nothing
            ' An unknown table gives Nothing; an unknown row in a known table gives whatever the
            ' row indexer returns.
            If Not foundTable Is Nothing Then
                result = foundTable.Rows(rowKeyValue)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Tries to get the table row that is referenced.
        ''' </summary>
        ''' <param name="reference">The reference value.</param>
        ''' <param name="row">When the method returns, contains the element that has been found.</param>
        ''' <returns>Returns true, if the row is contained, else false.</returns>
        Public Function TryGetTableRow(reference As ReferenceValue, ByRef row As Row) As Boolean
            ' reference must not be Nothing, because it is dereferenced without a check. The
            ' disposal check runs inside GetTableRow.
            Return Me.TryGetTableRow(reference.TableKeyValue, reference.RowKeyValue, row)
        End Function

        ''' <summary>
        ''' Tries to get the table row with the specified identification key.
        ''' </summary>
        ''' <param name="key">The identifcation key.</param>
        ''' <param name="row">When the method returns, contains the element that has been found.</param>
        ''' <returns>Returns true, if the row is contained, else false.</returns>
        Public Function TryGetTableRow(key As CellKey, ByRef row As Row) As Boolean
            Dim foundTable As Table = Nothing
            If Not Me.TryGetTable(key, foundTable) Then
                Return False
            End If
            ' Row lookup and the out value are left to the table once the table is known.
            Return foundTable.TryGetRow(key.RowKeyValue, row)
        End Function

        ''' <summary>
        ''' Tries to get the table row.
        ''' </summary>
        ''' <param name="tableKeyValue">The table key value.</param>
        ''' <param name="rowKeyValue">The row key value.</param>
        ''' <param name="row">When the method returns, contains the element that has been found.</param>
        ''' <returns>Returns true, if the row is contained, else false.</returns>
        Public Function TryGetTableRow(tableKeyValue As Integer, rowKeyValue As Integer, ByRef row As Row) As Boolean
            ' The disposal check happens inside GetTableRow. row is assigned only on success.
            Dim actualRow As Row = Me.GetTableRow(tableKeyValue, rowKeyValue)
            If actualRow Is Nothing Then
                Return False
            End If
            row = actualRow
            Return True
        End Function

        ''' <summary>
        ''' Gets the table rows that are referenced.
        ''' </summary>
        ''' <param name="referenceList">The list of references.</param>
        ''' <returns>Returns the collection of rows or Nothing, if no row has been found.</returns>
        Public Function GetTableRows(referenceList As ReferenceValueList) As RowCollection
            Me.ThrowExceptionIfDisposed()
            Dim result As RowCollection = Nothing
            If referenceList Is Nothing Then
                Return Nothing
            Else
                result = New RowCollection
                Dim foundRow As Row = Nothing
                ' References that do not resolve are skipped. Duplicates are dropped by row key
                ' value, keeping the first occurrence and its order.
                For Each reference In referenceList
                    foundRow = Nothing
                    If Me.TryGetTableRow(reference, foundRow) Then
                        If Not result.ContainsKey(foundRow.KeyValue) Then
                            result.Add(foundRow)
                        End If
                    End If
                Next
                ' An empty result becomes Nothing, so callers never receive an empty collection.
                ' This differs from GetActorKeysForRow.
                If result.Count = 0 Then
                    result = Nothing
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Tries to get the table rows that are referenced.
        ''' </summary>
        ''' <param name="referenceList">The list of references.</param>
        ''' <param name="rowCollection">When the method returns, contains the collection of rows.</param>
        ''' <returns>Returns true, if rows have been found, else false.</returns>
        Public Function TryGetTableRows(referenceList As ReferenceValueList, ByRef rowCollection As RowCollection) As Boolean
            ' rowCollection is assigned only when at least one row was found.
            Dim foundRows As RowCollection = Me.GetTableRows(referenceList)
            If foundRows Is Nothing Then
                Return False
            Else
                rowCollection = foundRows
                Return True
            End If
        End Function

#End Region

#Region "Reference functions"
        ''' <summary>
        ''' Checks, if a row reference points to a valid row.
        ''' </summary>
        ''' <param name="reference">The reference to be checked.</param>
        ''' <returns>Returns true, when the reference points to a valid row, else false.</returns>
        Public Function IsValidRowReference(reference As ReferenceValue) As Boolean
            Me.ThrowExceptionIfDisposed()
            Dim referencedTable As Table = Nothing
            If reference Is Nothing Then
                Return False
            Else
                ' Only the table's existence and the row key are checked; the row's contents are
                ' not examined.
                referencedTable = Me.m_Model.Tables(reference.TableKeyValue)
            End If
            If referencedTable Is Nothing Then
                Return False
            Else
                Return referencedTable.Rows.Contains(reference.RowKey)
            End If
        End Function

#End Region

#Region "Dereference functions"
        ''' <summary>
        ''' Tries to get the referenced cell from the row identified by the specified key.
        ''' </summary>
        ''' <param name="key">The key of the row.</param>
        ''' <param name="item">The cell that has been found, when the method returns.</param>
        ''' <returns>Returns True when the cell has been found, else False.</returns>
        Public Function TryGetCell(key As CellKey, ByRef item As Cell) As Boolean
            Dim foundRow As Row = Nothing
            If Me.TryGetTableRow(key, foundRow) Then
                ' True means the row exists, not that the cell holds a value. item is whatever the
                ' row's cell indexer returns for the column key.
                item = foundRow.Cells(key.ColumnKeyValue)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Tries to get the referenced value from the row identified by the specified key.
        ''' Is that value not available, then false is returned.
        ''' </summary>
        ''' <param name="key">The key of the row.</param>
        ''' <param name="item">When the method returns, contains the value of the element that has been found.</param>
        ''' <returns>Returns true, if the value is contained, else false.</returns>
        Public Function TryGetCellValue(key As CellKey, ByRef item As CellValueBase) As Boolean
            Dim foundRow As Row = Nothing
            Dim foundCell As Cell
            If Not (Me.TryGetTableRow(key, foundRow)) Then
                Return False
            End If
            foundCell = foundRow.Cells(key.ColumnKeyValue)
            ' An existing cell without a value also gives False, and item is then left unchanged.
            If Not foundCell.HasValue Then
                Return False
            End If
            item = foundCell.Value
            Return True
        End Function

        ''' <summary>
        ''' Gets the referenced value from the row identified by the specified reference cell value
        ''' following the column identified by the column key.
        ''' </summary>
        ''' <param name="reference">The reference value.</param>
        ''' <param name="columnKey">The key of the column.</param>
        ''' <returns>Null (nothing), if rereference, row or column or combination of row and column does not exist.
        ''' In all other cases, the referenced cell value is returned.</returns>
        Public Function GetReferencedValue(reference As ReferenceValue, columnKey As String) As CellValueBase
            Me.ThrowExceptionIfDisposed()
            Dim referencedRow As Row = Me.GetTableRow(reference)
            If referencedRow Is Nothing Then
                Return Nothing
            End If
            ' The column is looked up by string key in the referenced row's own table, not in the
            ' table of the referring cell.
            Dim column As ColumnBase = referencedRow.Table.Columns(columnKey)
            If column Is Nothing Then
                Return Nothing
            End If
            Dim foundCell As Cell = referencedRow.Cells(column.Key)
            ' Only cells with status Available return a value; every other status gives Nothing.
            If Not foundCell.Status = CellStatus.Available Then
                Return Nothing
            End If
            Return foundCell.Value
        End Function

        ''' <summary>
        ''' Gets the referenced string value from the row identified by the specified reference cell value
        ''' following the column identified by the column key.
        ''' </summary>
        ''' <param name="reference">The reference value.</param>
        ''' <param name="columnKey">The key of the column.</param>
        ''' <returns>Null (nothing), if rereference, row or column or combination of row and column does not exist,
        ''' or if the value is not a string.
        ''' In all other cases, the referenced string value is returned.</returns>
        Public Function GetReferencedStringValue(reference As ReferenceValue, columnKey As String) As StringValue
            Me.ThrowExceptionIfDisposed()
            Dim value As CellValueBase = Me.GetReferencedValue(reference, columnKey)
            If value Is Nothing Then
                Return Nothing
            Else
                ' A value of the wrong type gives Nothing, the same as a missing row or column, so
                ' callers cannot tell the two apart.
                If TypeOf value Is StringValue Then
                    Return CType(value, StringValue)
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Gets the referenced cell value from the row identified by the specified reference cell value
        ''' following the column identified by the column key, which is also a reference.
        ''' </summary>
        ''' <param name="reference">The reference value.</param>
        ''' <param name="columnKey">The key of the column.</param>
        ''' <returns>Null (nothing), if rereference, row or column or combination of row and column does not exist,
        ''' or if the value is not a reference to another row.
        ''' In all other cases, the referenced reference value is returned.</returns>
        Public Function GetReferencedReferenceValue(reference As ReferenceValue, columnKey As String) As ReferenceValue
            Me.ThrowExceptionIfDisposed()
            Dim value As CellValueBase = Me.GetReferencedValue(reference, columnKey)
            If value Is Nothing Then
                Return Nothing
            Else
                ' Same rule as above: any non-reference value gives Nothing.
                If TypeOf value Is ReferenceValue Then
                    Return CType(value, ReferenceValue)
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Gets the referenced cell value from the row identified by the specified reference cell value
        ''' following the column identified by the column key, which is also a reference list.
        ''' </summary>
        ''' <param name="reference">The reference value.</param>
        ''' <param name="columnKey">The key of the column.</param>
        ''' <returns>Null (nothing), if rereference, row or column or combination of row and column does not exist,
        ''' or if the value is not a reference list to other rows.
        ''' In all other cases, the referenced reference list value is returned.</returns>
        Public Function GetReferencedReferenceListValue(reference As ReferenceValue, columnKey As String) As ReferenceValueList
            Me.ThrowExceptionIfDisposed()
            Dim value As CellValueBase = Me.GetReferencedValue(reference, columnKey)
            If value Is Nothing Then
                Return Nothing
            Else
                ' Same rule as above: any value that is not a reference list gives Nothing.
                If TypeOf value Is ReferenceValueList Then
                    Return CType(value, ReferenceValueList)
                Else
                    Return Nothing
                End If
            End If
        End Function
#End Region

#Region "Actor helper functions"
        ''' <summary>
        ''' Gets the collection of actor keys used by cells in a row.
        ''' </summary>
        ''' <param name="rowReference">A reference to the row which contains the actors.</param>
        ''' <returns>Returns the collection of keys to the actors. If the row does not exist
        ''' or the row has no actors, an empty collection is returned.</returns>
        Public Function GetActorKeysForRow(ByVal rowReference As ReferenceValue) As Actor3DKeyCollection
            Me.ThrowExceptionIfDisposed()
            Dim referencedRow As Row = Me.GetTableRow(rowReference)
            ' Callers always get a collection, never Nothing. A missing row or a row without 3D
            ' geometry both give a new empty collection.
            If referencedRow Is Nothing Then
                Return New Actor3DKeyCollection
            End If
            If referencedRow.HasReferenceGeometry3D Then
                ' The row's own ActorKeys collection is returned, not a freshly built one.
                Return referencedRow.ReferenceGeometry3D.ActorKeysCollection
            End If
            Return New Actor3DKeyCollection
        End Function
#End Region

#Region "Content setter functions"

        ''' <summary>
        ''' Sets a new string value for the single cells in the column of the tables of the specified rows with the specified identification.
        ''' Non matching values are ignored, but columns, which are not of the specified type, are allowed.
        ''' The row will be partially cleared, if the new value is empty.
        ''' </summary>
        ''' <param name="identity">The identification of the column.</param>
        ''' <param name="newValue">The new value. If the value is empty, the content will be cleared for compatible columns.</param>
        ''' <param name="rows">The enumerable of rows affected.</param>
        ''' <returns>The number of cells which were set.</returns>
        Public Function SetStringValueForRows(identity As IdentityBase, newValue As String, rows As IEnumerable(Of Row)) As Integer
            ' Both arguments are checked before the rows are enumerated. This method works only
            ' through the rows and does not read m_Model.
            If identity Is Nothing Then Throw New ArgumentNullException("identity", "identity is null")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "rows is null")
            Dim result As Integer = 0
            Dim column As ColumnBase = Nothing
            Dim lastTable As Table = Nothing
            For Each currentRow As Row In rows
                Dim actualTable As Table = currentRow.Table
                ' The column lookup is cached per table and redone only when consecutive rows come
                ' from different tables. Grouping the rows by table keeps lookups to one per
                ' group.
                If (lastTable Is Nothing) OrElse (Not actualTable = lastTable) Then
                    column = actualTable.Columns.Item(identity.Key)
                    lastTable = actualTable
                End If
                ' A table without the identified column skips the row, and the row is not counted.
                If Not column Is Nothing Then
                    ' check for matching type
                    If column.ColumnType = ColumnType.String AndAlso column.AggregationType = AggregationType.Single Then
                        ' only set value, when column type is matching
                        If String.IsNullOrEmpty(newValue) Then
                            ' clear the cell with the single value
                            currentRow.Cells.Remove(column.Key)
                        Else
                            currentRow.Cells.Add(column.Key, newValue)
                        End If
                        ' Clears are counted as well as sets, even when the cell held no value
                        ' before. ClearCells, by contrast, counts only actual removals.
                        result += 1
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sets a new floating point value for the single cells in the column of the tables of the specified rows with the specified identification.
        ''' Non matching values are ignored, but columns, which are not of the specified type, are allowed.
        ''' The row will be partially cleared, if the new value is empty.
        ''' </summary>
        ''' <param name="identity">The identification of the column.</param>
        ''' <param name="newValue">The new value. If no value is set (nothing), the content will be cleared for compatible columns.</param>
        ''' <param name="rows">The enumerable of rows affected.</param>
        ''' <returns>The number of cells which were set.</returns>
        Public Function SetDoubleValueForRows(identity As IdentityBase, newValue As Double?, rows As IEnumerable(Of Row)) As Integer
            If identity Is Nothing Then Throw New ArgumentNullException("identity", "identity is null")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "rows is null")
            Dim result As Integer = 0
            Dim column As ColumnBase = Nothing
            Dim lastTable As Table = Nothing
            For Each currentRow As Row In rows
                Dim actualTable As Table = currentRow.Table
                If (lastTable Is Nothing) OrElse (Not actualTable = lastTable) Then
                    column = actualTable.Columns.Item(identity.Key)
                    lastTable = actualTable
                End If
                ' A column of the right name but a different type or aggregation is passed over
                ' silently.
                If Not column Is Nothing Then
                    ' check for matching type
                    If column.ColumnType = ColumnType.Double AndAlso column.AggregationType = AggregationType.Single Then
                        ' only set value, when column type is matching
                        If Not newValue.HasValue Then
                            ' clear the cell with the single value
                            currentRow.Cells.Remove(column.Key)
                        Else
                            ' Only the non-null path writes; Nothing for newValue removes the
                            ' single value instead.
                            currentRow.Cells.Add(column.Key, newValue.Value)
                        End If
                        result += 1
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sets a new integer value for the single cells in the column of the tables of the specified rows with the specified identification.
        ''' Non matching values are ignored, but columns, which are not of the specified type, are allowed.
        ''' The row will be partially cleared, if the new value is empty.
        ''' </summary>
        ''' <param name="identity">The identification of the column.</param>
        ''' <param name="newValue">The new value. If no value is set (nothing), the content will be cleared for compatible columns.</param>
        ''' <param name="rows">The enumerable of rows affected.</param>
        ''' <returns>The number of cells which were set.</returns>
        Public Function SetIntegerValueForRows(identity As IdentityBase, newValue As Integer?, rows As IEnumerable(Of Row)) As Integer
            If identity Is Nothing Then Throw New ArgumentNullException("identity", "identity is null")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "rows is null")
            Dim result As Integer = 0
            Dim column As ColumnBase = Nothing
            Dim lastTable As Table = Nothing
            For Each currentRow As Row In rows
                Dim actualTable As Table = currentRow.Table
                If (lastTable Is Nothing) OrElse (Not actualTable = lastTable) Then
                    column = actualTable.Columns.Item(identity.Key)
                    lastTable = actualTable
                End If
                If Not column Is Nothing Then
                    ' check for matching type
                    If column.ColumnType = ColumnType.Integer AndAlso column.AggregationType = AggregationType.Single Then
                        ' only set value, when column type is matching
                        If Not newValue.HasValue Then
                            ' clear the cell with the single value
                            currentRow.Cells.Remove(column.Key)
                        Else
                            currentRow.Cells.Add(column.Key, newValue.Value)
                        End If
                        result += 1
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sets a new boolean value for the single cells in the column of the tables of the specified rows with the specified identification.
        ''' Non matching values are ignored, but columns, which are not of the specified type, are allowed.
        ''' The row will be partially cleared, if the new value is empty.
        ''' </summary>
        ''' <param name="identity">The identification of the column.</param>
        ''' <param name="newValue">The new value. If no value is set (nothing), the content will be cleared for compatible columns.</param>
        ''' <param name="rows">The enumerable of rows affected.</param>
        ''' <returns>The number of cells which were set.</returns>
        Public Function SetBooleanValueForRows(identity As IdentityBase, newValue As Boolean?, rows As IEnumerable(Of Row)) As Integer
            If identity Is Nothing Then Throw New ArgumentNullException("identity", "identity is null")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "rows is null")
            Dim result As Integer = 0
            Dim column As ColumnBase = Nothing
            Dim lastTable As Table = Nothing
            For Each currentRow As Row In rows
                Dim actualTable As Table = currentRow.Table
                If (lastTable Is Nothing) OrElse (Not actualTable = lastTable) Then
                    column = actualTable.Columns.Item(identity.Key)
                    lastTable = actualTable
                End If
                If Not column Is Nothing Then
                    ' check for matching type
                    If column.ColumnType = ColumnType.Boolean AndAlso column.AggregationType = AggregationType.Single Then
                        ' only set value, when column type is matching
                        If Not newValue.HasValue Then
                            ' clear the cell with the single value
                            currentRow.Cells.Remove(column.Key)
                        Else
                            currentRow.Cells.Add(column.Key, newValue.Value)
                        End If
                        result += 1
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sets a new measure value for the single cells in the column of the tables of the specified rows with the specified identification.
        ''' Non matching values are ignored, but columns, which are not of the specified type, are allowed.
        ''' The row will be partially cleared, if the new value is empty.
        ''' </summary>
        ''' <param name="identity">The identification of the column.</param>
        ''' <param name="newValue">The new value. If the value is empty, the content will be cleared for compatible columns.
        ''' </param>
        ''' <param name="rows">The enumerable of rows affected.</param>
        ''' <returns>The number of cells which were set.</returns>
        Public Function SetMeasureValueForRows(identity As IdentityBase, newValue As MeasureValue, rows As IEnumerable(Of Row)) As Integer
            If identity Is Nothing Then Throw New ArgumentNullException("identity", "identity is null")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "rows is null")
            Dim result As Integer = 0
            Dim column As ColumnBase = Nothing
            Dim lastTable As Table = Nothing
            For Each currentRow As Row In rows
                Dim actualTable As Table = currentRow.Table
                If (lastTable Is Nothing) OrElse (Not actualTable = lastTable) Then
                    column = actualTable.Columns.Item(identity.Key)
                    lastTable = actualTable
                End If
                If Not column Is Nothing Then
                    ' check for matching type
                    If (column.ColumnType = ColumnType.MeasureValue) AndAlso (column.AggregationType = AggregationType.Single) Then
                        ' only set value, when column type is matching
                        If newValue Is Nothing Then
                            ' clear the cell with the single value
                            currentRow.Cells.Remove(column.Key)
                        Else
                            currentRow.Cells.Add(column.Key, newValue)
                        End If
                        result += 1
                    End If
                End If
            Next
            Return result
        End Function

#End Region

#Region "Content conversion functions"

        ''' <summary>
        ''' Tries to convert a single cell value to the type expected in the target column.
        ''' </summary>
        ''' <param name="sourceCell">The cell holding the value.</param>
        ''' <param name="targetColumn">A column with the target type.</param>
        ''' <param name="result">When the method returns, contains the converted value.</param>
        ''' <returns>Returns True, if the conversion was possible, else False.</returns>
        Public Shared Function TryConvertSingleCellValue(ByVal sourceCell As Cell,
                                                         ByVal targetColumn As ColumnBase,
                                                         ByRef result As CellValueBase) As Boolean
            ' Measure columns supply their own unit as the target unit. Because no source unit is
            ' passed, the source value is taken to be in that same unit.
            If TypeOf targetColumn Is Columns.MeasureValueColumnBase Then
                Return TryConvertToAnotherValue(sourceCell, targetColumn.ColumnType, Nothing, DirectCast(targetColumn, Columns.MeasureValueColumnBase).Unit, result)
            Else
                Return TryConvertToAnotherValue(sourceCell, targetColumn.ColumnType, Nothing, Nothing, result)
            End If
        End Function

        ''' <summary>
        ''' Tries to convert a single cell value to the type expected in the target column.
        ''' </summary>
        ''' <param name="sourceCell">The cell holding the value.</param>
        ''' <param name="targetColumnType">The type of the target column.</param>
        ''' <param name="result">When the method returns, contains the converted value.</param>
        ''' <returns>Returns True, if the conversion was possible, else False.</returns>
        Public Shared Function TryConvertSingleCellValue(ByVal sourceCell As Cell,
                                                         ByVal targetColumnType As Columns.ColumnType,
                                                         ByRef result As CellValueBase) As Boolean
            Return TryConvertToAnotherValue(sourceCell, targetColumnType, Nothing, Nothing, result)
        End Function

        ''' <summary>
        ''' Tries to convert a single cell value of a measure column type to the type expected in the target column.
        ''' </summary>
        ''' <param name="sourceCell">The cell holding the value.</param>
        ''' <param name="targetUnit">The unit of the target column.</param>
        ''' <param name="result">When the method returns, contains the converted value.</param>
        ''' <returns>Returns True, if the conversion was possible, else False.</returns>
        Public Shared Function TryConvertSingleCellValue(ByVal sourceCell As Cell,
                                                         ByVal targetUnit As UnitDefinitionBase,
                                                         ByRef result As CellValueBase) As Boolean
            ' No source unit is given, so the source measure is assumed to already be in
            ' targetUnit. Only a type change happens, not a unit conversion.
            Return TryConvertToAnotherValue(sourceCell, Columns.ColumnType.MeasureValue, Nothing, targetUnit, result)
        End Function

        ''' <summary>
        ''' Tries to convert a single cell value of a measure column type to the type expected in the target column.
        ''' </summary>
        ''' <param name="sourceCell">The cell holding the value.</param>
        ''' <param name="sourceUnit">The unit of the source cell value.</param>
        ''' <param name="targetUnit">The unit of the target column.</param>
        ''' <param name="result">When the method returns, contains the converted value.</param>
        ''' <returns>Returns True, if the conversion was possible, else False.</returns>
        Public Shared Function TryConvertSingleCellValue(ByVal sourceCell As Cell,
                                                         ByVal sourceUnit As UnitDefinitionBase,
                                                         ByVal targetUnit As UnitDefinitionBase,
                                                         ByRef result As CellValueBase) As Boolean
            ' Both units are given, so measure and double sources are converted from sourceUnit to
            ' targetUnit.
            Return TryConvertToAnotherValue(sourceCell, Columns.ColumnType.MeasureValue, sourceUnit, targetUnit, result)
        End Function

        ''' <summary>
        ''' Tries to convert the value of a single cell to a value of the target column type.
        ''' </summary>
        ''' <param name="sourceCell">The cell holding the value.</param>
        ''' <param name="targetColumnType">The type of the target column.</param>
        ''' <param name="sourceUnit">The unit of the source value. If not set, the target unit is used.</param>
        ''' <param name="targetUnit">The unit of the target column.</param>
        ''' <param name="result">When the method returns, contains the converted value.</param>
        ''' <returns>Returns True, if the conversion was possible, else False.</returns>
        Private Shared Function TryConvertToAnotherValue(ByVal sourceCell As Cell,
                                                         ByVal targetColumnType As Columns.ColumnType,
                                                         ByVal sourceUnit As UnitDefinitionBase,
                                                         ByVal targetUnit As UnitDefinitionBase,
                                                         ByRef result As CellValueBase) As Boolean
            Dim sourceColumn As ColumnBase = sourceCell.Column
            Dim numericValue As Double
            Dim wholeNumber As Integer
            Dim sourceText As String
            Dim normalizedText As String
            ' without a source unit, the value is taken to be in the target unit
            If sourceUnit Is Nothing Then
                sourceUnit = targetUnit
            End If
            ' Only single-value source columns are accepted. The check runs before the empty-cell
            ' check, so even an empty cell in an aggregated column throws here.
            If Not sourceColumn.AggregationType = AggregationType.Single Then
                Throw New ArgumentException("", "")
            End If
            ' An empty source cell counts as a successful conversion with result Nothing. A True
            ' return therefore does not promise a value, and callers should treat Nothing as
            ' "clear the target".
            If Not sourceCell.HasValue Then
                result = Nothing
                Return True
            End If
            ' When the types already match, the existing value object is handed back as is. The
            ' one exception is a measure whose source and target units differ; it is rebuilt in
            ' the target unit.
            If sourceColumn.ColumnType = targetColumnType Then
                If targetColumnType = Columns.ColumnType.MeasureValue AndAlso Not sourceUnit = targetUnit Then
                    numericValue = DirectCast(sourceCell.Value, MeasureValue).Value
                    result = New MeasureValue(Application.UnitUtility.ConvertMeasureValue(numericValue, sourceUnit, targetUnit))
                Else
                    result = sourceCell.Value
                End If
                Return True
            End If
            If targetColumnType = Columns.ColumnType.String Then
                If sourceColumn.ColumnType = Columns.ColumnType.MeasureValue Then
                    ' Measures are formatted in the target unit, so the text follows the target
                    ' column's unit rather than the source's.
                    result = New StringValue(DirectCast(sourceCell.Value, MeasureValue).ToString(targetUnit))
                Else
                    result = New StringValue(sourceCell.Value.ToString())
                End If
                Return True
            ElseIf targetColumnType = Columns.ColumnType.MeasureValue Then
                Select Case sourceColumn.ColumnType
                    Case Columns.ColumnType.String
                        ' Text parsed into a measure is taken as already being in the target unit.
                        ' No unit conversion is applied here, even when both units are given.
                        If Application.TryGetDoubleFromString(DirectCast(sourceCell.Value, StringValue).Value, numericValue) Then
                            result = New MeasureValue(numericValue)
                            Return True
                        End If
                        Return False
                    Case Columns.ColumnType.Double
                        ' A plain double is converted only when a target unit exists and differs
                        ' from the source unit. With no target unit, the number is kept unchanged.
                        If targetUnit Is Nothing OrElse sourceUnit = targetUnit Then
                            result = New MeasureValue(DirectCast(sourceCell.Value, DoubleValue).Value)
                        Else
                            numericValue = DirectCast(sourceCell.Value, DoubleValue).Value
                            result = New MeasureValue(Application.UnitUtility.ConvertMeasureValue(numericValue, sourceUnit, targetUnit))
                        End If
                        Return True
                    Case Columns.ColumnType.Integer
                        ' Integers become measures with no unit conversion, unlike doubles.
                        result = New MeasureValue(CDbl(DirectCast(sourceCell.Value, IntegerValue).Value))
                        Return True
                    Case Else
                        Return False
                End Select
            ElseIf targetColumnType = Columns.ColumnType.Double Then
                Select Case sourceColumn.ColumnType
                    Case Columns.ColumnType.Integer
                        result = New DoubleValue(DirectCast(sourceCell.Value, IntegerValue).Value)
                        Return True
                    Case Columns.ColumnType.String
                        If Application.TryGetDoubleFromString(DirectCast(sourceCell.Value, StringValue).Value, numericValue) Then
                            result = New DoubleValue(numericValue)
                            Return True
                        End If
                        Return False
                    Case Columns.ColumnType.MeasureValue
                        result = New DoubleValue(DirectCast(sourceCell.Value, MeasureValue).Value)
                        Return True
                    Case Else
                        Return False
                End Select
            ElseIf targetColumnType = Columns.ColumnType.Integer Then
                Select Case sourceColumn.ColumnType
                    ' Integer sources never get here, because equal types return at the same-type
                    ' check above. Reference and referenced-by values cannot become numbers.
                    Case Columns.ColumnType.Integer, Columns.ColumnType.Reference, Columns.ColumnType.ReferencedBy
                        Return False
                    Case Columns.ColumnType.String
                        ' Integer.TryParse with default styles rejects decimals and group
                        ' separators. For example, "2.5" and "1,000" both fail and give False.
                        If Integer.TryParse(DirectCast(sourceCell.Value, StringValue).Value, wholeNumber) Then
                            result = New IntegerValue(wholeNumber)
                            Return True
                        End If
                        Return False
                    Case Columns.ColumnType.Double
                        ' CInt rounds to the nearest integer, with ties to even: 2.5 gives 2 and
                        ' 3.5 gives 4. Values outside the Int32 range throw OverflowException
                        ' instead of returning False.
                        result = New IntegerValue(CInt(DirectCast(sourceCell.Value, DoubleValue).Value))
                        Return True
                    Case Columns.ColumnType.MeasureValue
                        ' Same rounding and overflow rules as for doubles. The measure's unit is
                        ' ignored and only its raw number is used.
                        result = New IntegerValue(CInt(DirectCast(sourceCell.Value, MeasureValue).Value))
                        Return True
                    Case Columns.ColumnType.Boolean
                        If DirectCast(sourceCell.Value, BooleanValue).Value Then
                            result = New IntegerValue(1)
                        Else
                            result = New IntegerValue(0)
                        End If
                        Return True
                    Case Columns.ColumnType.Logical
                        ' An unknown three-state value gives Nothing with a True return, the same
                        ' as an empty source cell.
                        Select Case DirectCast(sourceCell.Value, LogicalValue).Value
                            Case LogicalType.True
                                result = New IntegerValue(1)
                            Case LogicalType.False
                                result = New IntegerValue(0)
                            Case LogicalType.Unknown
                                result = Nothing
                        End Select
                        Return True
                    Case Else
                        Return False
                End Select
            ElseIf targetColumnType = Columns.ColumnType.Logical Then
                Select Case sourceColumn.ColumnType
                    Case Columns.ColumnType.Boolean
                        If DirectCast(sourceCell.Value, BooleanValue).Value Then
                            result = New LogicalValue(LogicalType.True)
                        Else
                            result = New LogicalValue(LogicalType.False)
                        End If
                        Return True
                    Case Columns.ColumnType.Double
                        numericValue = DirectCast(sourceCell.Value, DoubleValue).Value
                        ' Only strictly positive numbers map to True. Zero, negatives and NaN map
                        ' to False; for example, -1 gives False.
                        If numericValue > 0 Then
                            result = New LogicalValue(LogicalType.True)
                        Else
                            result = New LogicalValue(LogicalType.False)
                        End If
                        Return True
                    Case Columns.ColumnType.Integer
                        wholeNumber = DirectCast(sourceCell.Value, IntegerValue).Value
                        If wholeNumber > 0 Then
                            result = New LogicalValue(LogicalType.True)
                        Else
                            result = New LogicalValue(LogicalType.False)
                        End If
                        Return True
                    Case Columns.ColumnType.String
                        sourceText = DirectCast(sourceCell.Value, StringValue).Value
                        ' Trimming and lower-casing make the word match ignore case and
                        ' surrounding blanks. ToLower uses the current culture.
                        normalizedText = sourceText.Trim().ToLower()
                        If normalizedText = "" OrElse normalizedText = "" Then
                            result = New LogicalValue(LogicalType.True)
                        ElseIf normalizedText = "" OrElse normalizedText = "" Then
                            result = New LogicalValue(LogicalType.False)
                        Else
                            ' Unrecognised text is still a success; it yields Unknown rather than
                            ' failing.
                            result = New LogicalValue(LogicalType.Unknown)
                        End If
                        Return True
                    Case Else
                        Return False
                End Select
            ElseIf targetColumnType = Columns.ColumnType.Boolean Then
                Select Case sourceColumn.ColumnType
                    Case Columns.ColumnType.Double
                        numericValue = DirectCast(sourceCell.Value, DoubleValue).Value
                        ' Same positive-only rule as for the three-state target: 0.0 and -3.5 give
                        ' False.
                        If numericValue > 0 Then
                            result = New BooleanValue(True)
                        Else
                            result = New BooleanValue(False)
                        End If
                        Return True
                    Case Columns.ColumnType.Integer
                        wholeNumber = DirectCast(sourceCell.Value, IntegerValue).Value
                        If wholeNumber > 0 Then
                            result = New BooleanValue(True)
                        Else
                            result = New BooleanValue(False)
                        End If
                        Return True
                    Case Columns.ColumnType.Logical
                        Select Case DirectCast(sourceCell.Value, LogicalValue).Value
                            Case LogicalType.True
                                result = New BooleanValue(True)
                            Case LogicalType.False
                                result = New BooleanValue(False)
                            Case LogicalType.Unknown
                                ' Unknown cannot be expressed as a flag, so the result is Nothing
                                ' with a True return.
                                result = Nothing
                        End Select
                        Return True
                    Case Columns.ColumnType.String
                        sourceText = DirectCast(sourceCell.Value, StringValue).Value
                        normalizedText = sourceText.Trim().ToLower()
                        If normalizedText = "" OrElse normalizedText = "" Then
                            result = New BooleanValue(True)
                        ElseIf Application.TryGetDoubleFromString(sourceText, numericValue) Then
                            If numericValue > 0 Then
                                result = New BooleanValue(True)
                            Else
                                result = New BooleanValue(False)
                            End If
                        Else
                            ' Text that is neither a recognised word nor a number becomes False,
                            ' not a failed conversion.
                            result = New BooleanValue(False)
                        End If
                        Return True
                    Case Else
                        Return False
                End Select
            End If
            ' Target types not handled above, such as references, cannot be produced by
            ' conversion.
            Return False
        End Function

#End Region

#Region "Content clearing functions"

        ''' <summary>
        ''' Clears the cells associated with the identification in the row list.
        ''' </summary>
        ''' <param name="identity">The identification of the column.</param>
        ''' <param name="rows">The enumerable of rows affected.</param>
        ''' <returns>The number of cells which were cleared.</returns>
        Public Function ClearCells(identity As IdentityBase, rows As IEnumerable(Of Row)) As Integer
            If identity Is Nothing Then Throw New ArgumentNullException("identity", "identity is null")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "rows is null")
            Dim column As ColumnBase
            Dim result As Integer = 0
            Dim suspendState As Boolean
            ' The current suspension state is remembered so that events are resumed only if this
            ' call suspended them. A caller that suspended earlier stays suspended.
            If Me.m_Model.IsSuspendedEvents Then
                suspendState = True
            Else
                Me.m_Model.SuspendEvents(True)
            End If
            For Each currentRow As Row In rows
                ' get the column by identification
                column = currentRow.Table.Columns.Item(identity.Key)
                If Not column Is Nothing Then
                    ' if column value has been cleared, add 1 to the result
                    If currentRow.Cells.Remove(column.Key) Then
                        result += 1
                    End If
                End If
            Next
            ' Resumes only the suspension that this method started.
            If Not suspendState Then
                Me.m_Model.ResumeEvents()
            End If
            Return result
        End Function

#End Region

#Region "Standard dispose implementation"
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.m_IsDisposed
            End Get
        End Property

        Friend Sub Dispose()
            ' Dispose can be called more than once; only the first call drops the model reference.
            If Not Me.IsDisposed Then
                ' external ref
                Me.m_Model = Nothing
                ' From here on, members that call ThrowExceptionIfDisposed throw
                ' ObjectDisposedException. The shared conversion functions do not depend on the
                ' instance.
                Me.m_IsDisposed = True
            End If
        End Sub

        Private Sub ThrowExceptionIfDisposed()
            ' The exception carries the full type name as the object name.
            If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
        End Sub
#End Region
    End Class
End Namespace
