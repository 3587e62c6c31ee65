Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.Pointer
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Partial Public MustInherit Class RowCellCollection

        ''' <summary>
        ''' Each helper below casts its Object argument to one expected type and calls a single
        ''' member. An object the cast cannot convert throws InvalidCastException. Where the target
        ''' type is a class, Nothing passes the cast and then fails on the member access. Callers
        ''' get the member's result unchanged, typed as Object unless the signature says otherwise.
        ''' </summary>
        Friend Shared Function GetRowTable(ByVal target As Object) As Object
            ' The cast needs a Row or a subclass of it, and the table comes back as Object, so a
            ' caller must cast it again before using any Table member.
            Return CType(target, Row).Table
        End Function

        Friend Shared Function GetItemModel(ByVal target As Object) As Object
            ' Any object derived from ModelItemBase passes this cast; GetCube below reads the Cube
            ' from the same base type.
            Return CType(target, ModelItemBase).Model
        End Function

        Friend Shared Function GetTableColumns(ByVal target As Object) As Object
            ' The column helpers below (GetColumnByKey, GetColumnByName, GetColumnByIdentity) cast
            ' their target to TableColumnCollection, so they can only take this result if it is of
            ' that type.
            Return CType(target, Table).Columns
        End Function

        Friend Shared Function GetColumnByKey(ByVal target As Object, ByVal columnKeyValue As Integer) As Object
            ' Lookup by integer key value; GetColumnKeyValue produces an Integer of the same kind
            ' from a ColumnBase.
            Return CType(target, TableColumnCollection).GetByKeyValue(columnKeyValue)
        End Function

        ''' <summary>
        ''' Typed as ColumnType rather than Object, so the caller gets the value without a further
        ''' cast.
        ''' </summary>
        Friend Shared Function GetColumnType(ByVal target As Object) As ColumnType
            Return CType(target, ColumnBase).ColumnType
        End Function

        Friend Shared Function GetResourceString(ByVal index As Integer) As Object
            ' No cast is made here; the index is passed straight to KeyFactory.GetString, so this
            ' helper needs no target object.
            Return KeyFactory.GetString(index)
        End Function

        Friend Shared Function GetTableName(ByVal target As Object) As Object
            ' GetResourceString, GetTableName and FormatText fit together by type, for example
            ' FormatText(GetResourceString(i), GetTableName(t)), where the table name fills {0}.
            Return CType(target, Table).Name
        End Function

        ''' <summary>
        ''' String.Format fills only placeholder {0}. A format string that names {1} or higher
        ''' throws FormatException, and a Nothing format throws ArgumentNullException.
        ''' </summary>
        Friend Shared Function FormatText(ByVal format As Object, ByVal argument As Object) As Object
            ' CStr converts a non-String format by Visual Basic rules first. For example, the
            ' format "Table {0}" with the argument "Walls" gives "Table Walls".
            Return String.Format(CStr(format), argument)
        End Function

        Friend Shared Function GetCellStatus(ByVal target As Object) As CellStatus
            ' Reads Status from a Cell; GetCellDataStatus at the end reads a property of the same
            ' name and type from CellData instead.
            Return CType(target, Cell).Status
        End Function

        Friend Shared Function GetRowKeyValue(ByVal target As Object) As Integer
            ' A Row exposes two separate integers: KeyValue here and TableKeyValue in the next
            ' helper.
            Return CType(target, Row).KeyValue
        End Function

        Friend Shared Function GetRowTableKeyValue(ByVal target As Object) As Integer
            Return CType(target, Row).TableKeyValue
        End Function

        Friend Shared Function GetCellColumn(ByVal target As Object) As Object
            ' The column comes back as Object. GetColumnKeyValue, GetColumnType and GetColumnKey
            ' each cast it to ColumnBase, so it must derive from that type for them to work.
            Return CType(target, Cell).Column
        End Function

        Friend Shared Function GetColumnKeyValue(ByVal target As Object) As Integer
            Return CType(target, ColumnBase).KeyValue
        End Function

        Friend Shared Function GetCellByIndex(ByVal target As Object, ByVal columnKeyValue As Integer) As Object
            ' Uses the collection's default indexer with an Integer. GetCellByColumnKey uses an
            ' indexer on the same collection with a ColumnKey, and the compiler picks the overload
            ' from the declared argument type.
            Return CType(target, RowCellCollection)(columnKeyValue)
        End Function

        Friend Shared Function CellHasValue(ByVal target As Object) As Boolean
            ' Lets a caller test for a value before reading it with GetCellValue.
            Return CType(target, Cell).HasValue
        End Function

        Friend Shared Function TryRemoveCell(ByVal target As Object, ByVal cellToRemove As Object) As Boolean
            ' Both arguments are cast before the call, so a wrong type for either throws before
            ' the internal storage is touched. Nothing for cellToRemove passes the cast as a null
            ' Cell.
            Return CType(target, RowCellCollection).TryRemoveCellFromInternalStorage(CType(cellToRemove, Cell))
        End Function

        Friend Shared Sub ReleaseColumn(ByVal target As Object)
            CType(target, ColumnBase).Release()
        End Sub

        Friend Shared Function GetCube(ByVal target As Object) As Object
            ' Pairs with GetCubeItems, which needs the returned object to be a Cube.
            Return CType(target, ModelItemBase).Cube
        End Function

        Friend Shared Function GetCubeItems(ByVal target As Object) As Object
            Return CType(target, Cube).GetItems()
        End Function

        Friend Shared Function GetRawCollection(ByVal target As Object) As Object
            Return CType(target, CellCollectionSource).GetCollection()
        End Function

        Friend Shared Function TryAddCell(ByVal target As Object, ByVal cellToAdd As Object, ByVal existingCell As Object) As Boolean
            ' Each of the three arguments is cast separately. A failing cast on any of them throws
            ' before TryAddCellToInternalStorage runs, and its Boolean result is returned
            ' unchanged.
            Return CType(target, RowCellCollection).TryAddCellToInternalStorage(CType(cellToAdd, Cell), CType(existingCell, Cell))
        End Function

        Friend Shared Sub ResetColumn(ByVal target As Object)
            ' Reset and ReleaseColumn call different members on the same ColumnBase, and neither
            ' returns a result.
            CType(target, ColumnBase).Reset()
        End Sub

        Friend Shared Function GetCellValue(ByVal target As Object) As Object
            ' Cell.Value is returned as Object. The typed helpers further down each read Value
            ' from one specific value class and return it in that class's own type.
            Return CType(target, Cell).Value
        End Function

        Friend Shared Sub ReleaseReferenceList(ByVal target As Object)
            CType(target, ReferenceValueList).Release()
        End Sub

        Friend Shared Sub TrimReferenceList(ByVal target As Object)
            ' Trim and Release are separate calls on a ReferenceValueList, and this helper makes
            ' no check between them.
            CType(target, ReferenceValueList).Trim()
        End Sub

        ''' <summary>
        ''' The result is whatever the list's indexer returns for this ReferenceValue; no separate
        ''' search is made here.
        ''' </summary>
        Friend Shared Function ContainsReference(ByVal target As Object, ByVal reference As Object) As Boolean
            Return CType(target, ReferenceValueList)(CType(reference, ReferenceValue))
        End Function

        ''' <summary>
        ''' Works with any non-generic IEnumerator. DisposeEnumerator below throws
        ''' InvalidCastException for an enumerator that does not implement IDisposable.
        ''' </summary>
        Friend Shared Function MoveNextItem(ByVal target As Object) As Boolean
            ' Under the standard IEnumerator contract, the first MoveNext moves onto the first
            ' element, and the call returns False once the enumerator is past the last one.
            Return CType(target, IEnumerator).MoveNext()
        End Function

        Friend Shared Sub DisposeEnumerator(ByVal target As Object)
            CType(target, IDisposable).Dispose()
        End Sub

        ''' <summary>
        ''' Remove reads this flag together with AreEventsCollecting on the same Model. It raises
        ''' the change event unless events are suspended and not being collected.
        ''' </summary>
        Friend Shared Function AreEventsSuspended(ByVal target As Object) As Boolean
            Return CType(target, Model).IsSuspendedEvents
        End Function

        Friend Shared Function AreEventsCollecting(ByVal target As Object) As Boolean
            ' Each call reads the Model's current flag; no value is cached between calls.
            Return CType(target, Model).IsCollectingEvents
        End Function

        Friend Shared Sub RaiseCellValueChanged(ByVal target As Object, ByVal args As Object)
            ' The args must be a CellValueChangeEventArgs. Any other type throws before
            ' OnCellValueChanged runs, so no event is raised.
            CType(target, Model).OnCellValueChanged(CType(args, CellValueChangeEventArgs))
        End Sub

        Friend Shared Function GetColumnByName(ByVal target As Object, ByVal name As Object) As Object
            Return CType(target, TableColumnCollection)(CStr(name))
        End Function

        Friend Shared Function GetColumnByIdentity(ByVal target As Object, ByVal key As IdentityKey) As Object
            ' This is the third way to look up a column, beside the integer key value and the
            ' name. Each lookup uses a different overload on the same collection.
            Return CType(target, TableColumnCollection)(key)
        End Function

        Friend Shared Function GetColumnKey(ByVal target As Object) As ColumnKey
            ' The typed ColumnKey can go directly to GetCellByColumnKey or ContainsColumnKey
            ' without a cast.
            Return CType(target, ColumnBase).Key
        End Function

        Friend Shared Function GetCellByColumnKey(ByVal target As Object, ByVal key As ColumnKey) As Object
            Return CType(target, RowCellCollection)(key)
        End Function

        Friend Shared Function ContainsColumnKey(ByVal target As Object, ByVal key As ColumnKey) As Boolean
            ' Lets a caller check for a key before using the ColumnKey indexer in
            ' GetCellByColumnKey.
            Return CType(target, RowCellCollection).Contains(key)
        End Function

        Friend Shared Function GetStringValue(ByVal target As Object) As Object
            ' Unlike the numeric helpers below, the string comes back typed as Object.
            Return CType(target, StringValue).Value
        End Function

        Friend Shared Function GetDoubleValue(ByVal target As Object) As Double
            Return CType(target, DoubleValue).Value
        End Function

        Friend Shared Function GetIntegerValue(ByVal target As Object) As Integer
            Return CType(target, IntegerValue).Value
        End Function

        Friend Shared Function GetLogicalValue(ByVal target As Object) As LogicalType
            ' LogicalValue returns LogicalType, which is a different type from the Boolean that
            ' BooleanValue returns in the next helper.
            Return CType(target, LogicalValue).Value
        End Function

        Friend Shared Function GetBooleanValue(ByVal target As Object) As Boolean
            Return CType(target, BooleanValue).Value
        End Function

        Friend Shared Function GetCellDataStatus(ByVal target As Object) As CellStatus
            ' Same property name and return type as GetCellStatus, but this cast takes a CellData
            ' rather than a Cell.
            Return CType(target, CellData).Status
        End Function

    End Class
End Namespace
