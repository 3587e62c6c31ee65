Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel.Helpers

    ''' <summary>
    ''' Helper class to access and manipulate <see cref="Model"/> data. 
    ''' </summary>
    ''' <remarks>
    ''' Due to the fact that <see cref="Row"/> and <see cref="Cell"/> instances are not constant
    ''' over time (i.e., dynamically added or removed from the <see cref="Model"/>) this helper
    ''' class should be used for each access only and not one instance for the whole application runtime.
    ''' </remarks>
    Public NotInheritable Class ModelHelper

#Region " Members "

        ''' <summary>
        ''' Associated <see cref="Model"/> object.
        ''' </summary>
        Private mModel As Model
        ''' <summary>
        ''' Disposed flag.
        ''' </summary>
        Private disposedValue As Boolean

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Creates a new <see cref="ModelHelper"/> instance with the given <see cref="Model"/> object.
        ''' </summary>
        Friend Sub New(ByVal pModel As Model)
            ' The model is read live on each call, so rows and cells reflect the model's state at
            ' the time of the call, not at construction.
            Me.mModel = pModel
        End Sub

#End Region

#Region " Disposable Implementation "

        ''' <summary>
        ''' Returns whether this object is disposed.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Disposes the current <see cref="ModelHelper"/> instance.
        ''' </summary>
        Friend Sub DisposeObject()

            ' After the first call, repeated calls do nothing.
            If (Not Me.IsDisposed) Then

                If (True) Then

                    ' Dropping the model reference means every later method that calls
                    ' CheckIfDisposed throws ObjectDisposedException instead of reading the model.
                    Me.mModel = Nothing
                End If

                Me.disposedValue = True
            End If

        End Sub

        ''' <summary>
        ''' Checks if object is already disposed.
        ''' </summary>
        ''' <exception cref="ObjectDisposedException" />
        Private Sub CheckIfDisposed()

            If (Me.IsDisposed) Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If

        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Tries to get the <see cref="Table"/> instance given by the given <see cref="ReferenceValue"/>
        ''' instance.
        ''' </summary>
        ''' <param name="reference">The <see cref="ReferenceValue"/> that identifies the requested <see cref="Table"/>.</param>
        ''' <param name="table">The <see cref="Table"/> to be retrieved.</param>
        ''' <returns>True when item was found, False when not.</returns>
        Public Function TryGetTable(ByVal reference As ReferenceValue, ByRef table As Table) As Boolean
            Me.CheckIfDisposed()

            If (reference IsNot Nothing) Then
                Return Me.TryGetTable(reference.TableKeyValue, table)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the <see cref="Table"/> instance given by the given <see cref="CellKey"/> instance.
        ''' </summary>
        ''' <param name="key">The <see cref="CellKey"/> that identifies the requested <see cref="Table"/>.</param>
        ''' <param name="table">The <see cref="Table"/> to be retrieved.</param>
        ''' <returns>True when item was found, False when not.</returns>
        Public Function TryGetTable(ByVal key As CellKey, ByRef table As Table) As Boolean
            Me.CheckIfDisposed()
            Dim item As ColumnBase = Nothing

            If (Me.mModel.Tables.TryGetValue(key.ColumnKeyValue, item)) Then
                table = item.Table
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the <see cref="Table"/> instance given by its key.
        ''' </summary>
        ''' <param name="tableKeyValue">The <see cref="Table"/> key identifies the requested <see cref="Table"/>.</param>
        ''' <param name="table">The <see cref="Table"/> to be retrieved.</param>
        ''' <returns>True when item was found, False when not.</returns>
        Friend Function TryGetTable(ByVal tableKeyValue As Integer, ByRef table As Table) As Boolean
            Me.CheckIfDisposed()
            Dim item As Table = Nothing
            item = Me.mModel.Tables(tableKeyValue)

            ' An unknown table key gives False and leaves table as the caller passed it, so
            ' callers must initialise the ByRef argument.
            If (item IsNot Nothing) Then
                table = item
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get a specific <see cref="Row"/> of the <see cref="Model"/> object referenced by the
        ''' <paramref name="reference"/> parameter.
        ''' </summary>
        ''' <param name="reference">The <see cref="ReferenceValue"/> identifying the <see cref="Row"/> in the <see cref="Model"/>.</param>
        ''' <returns>The <see cref="Row"/> instance if found, else Nothing.</returns>
        Public Function GetTableRow(ByVal reference As ReferenceValue) As Row
            Me.CheckIfDisposed()

            If (reference IsNot Nothing) Then

                Return Me.GetTableRow(reference.TableKeyValue, reference.RowKeyValue)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Tries to get a specific <see cref="Row"/> of the <see cref="Model"/> object.
        ''' </summary>
        ''' <param name="tableKeyValue">The key of the <see cref="Table"/> the <see cref="Row"/> is attached to.</param>
        ''' <param name="rowKeyValue">The key of the <see cref="Row"/> to be found in <see cref="Model"/>.</param>
        ''' <returns>The <see cref="Row"/> instance if found, else Nothing.</returns>
        Friend Function GetTableRow(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer) As Row
            Me.CheckIfDisposed()
            Dim item As Table = Nothing
            item = Me.mModel.Tables(tableKeyValue)

            If (item IsNot Nothing) Then
                Return item.Rows(rowKeyValue)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Tries to get the one specific <see cref="Row"/> of the <see cref="Model"/> object given by its <paramref name="reference"/> .
        ''' </summary>
        ''' <param name="reference">The <see cref="ReferenceValue"/> identifying the <see cref="Row"/> in the <see cref="Model"/>.</param>
        ''' <param name="row">The <see cref="Row"/> to be retrieved (out).</param>
        ''' <returns>True when item was found, False when not.</returns>
        Public Function TryGetTableRow(ByVal reference As ReferenceValue, ByRef row As Row) As Boolean
            ' reference is read without a Nothing check, so it must not be Nothing here.
            ' GetTableRow(ReferenceValue) returns Nothing for such a reference instead.
            Return Me.TryGetTableRow(reference.TableKeyValue, reference.RowKeyValue, row)
        End Function

        ''' <summary>
        ''' Tries to get the one specific <see cref="Row"/> of the <see cref="Model"/> object given by its <see cref="CellKey"/>.
        ''' </summary>
        ''' <param name="key">The <see cref="CellKey"/> to identify the <see cref="Row"/> in the <see cref="Model"/>.</param>
        ''' <param name="row">The <see cref="Row"/> to be retrieved (out).</param>
        ''' <returns>True when item was found, False when not.</returns>
        Public Function TryGetTableRow(ByVal key As CellKey, ByRef row As Row) As Boolean
            Dim item As Table = Nothing

            If (Not Me.TryGetTable(key, item)) Then
                Return False
            End If

            Return item.TryGetRow(key.RowKeyValue, row)
        End Function

        ''' <summary>
        ''' Tries to get the one specific <see cref="Row"/> of the <see cref="Model"/> object given
        ''' by the keys specified.
        ''' </summary>
        ''' <param name="tableKeyValue">The key of the <see cref="Table"/> the <see cref="Row"/> is attached to.</param>
        ''' <param name="rowKeyValue">The key of the <see cref="Row"/> to be found in <see cref="Model"/>.</param>
        ''' <param name="row">The <see cref="Row"/> to be retrieved (out).</param>
        ''' <returns>True when item was found, False when not.</returns>
        Public Function TryGetTableRow(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer, ByRef row As Row) As Boolean
            Dim item As Row

            item = Me.GetTableRow(tableKeyValue, rowKeyValue)

            ' On False, row is left as the caller passed it.
            If (item Is Nothing) Then
                Return False
            End If

            row = item
            Return True
        End Function

        ''' <summary>
        ''' Gets a set of <see cref=" Row"/> objects from the <see cref="Model"/> given by the collection of
        ''' <see cref="ReferenceValue"/> objects within the <paramref name="referenceList"/> object.
        ''' </summary>
        ''' <param name="referenceList">The <see cref="ReferenceValueList"/>, a collection of <see cref="ReferenceValue"/>
        ''' used to get the <see cref="Row"/> objects.</param>
        ''' <returns>The <see cref="RowCollection"/> of <see cref=" Row"/> objects when at least one <paramref name="referenceList"/>
        ''' item could be found.</returns>
        ''' <remarks>
        ''' If none of the <paramref name="referenceList"/>' items is found or <paramref name="referenceList"/> is
        ''' Nothing, then the returned value will also be Nothing (null).
        ''' </remarks>
        Public Function GetTableRows(ByVal referenceList As ReferenceValueList) As RowCollection
            Me.CheckIfDisposed()
            Dim item As Row
            Dim list As RowCollection

            If (referenceList Is Nothing) Then
                Return Nothing
            End If

            list = New RowCollection

            ' References that do not resolve to a row are skipped without error.
            For Each ref As ReferenceValue In referenceList
                item = Nothing

                If (Me.TryGetTableRow(ref, item)) Then
                    Dim key As RowKey = item.Key

                    ' Duplicate references to the same row yield it once, in the order of first
                    ' appearance. For example, references A, B, A and one that does not resolve
                    ' give the rows A and B.
                    If (Not list.Contains(key)) Then
                        list.Add(item)
                    End If

                End If
            Next

            ' An empty result is returned as Nothing, never as an empty collection, so callers
            ' must check for Nothing. An empty input list also gives Nothing.
            If (list.Count <> 0) Then
                Return list
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Tries to get a set of <see cref=" Row"/> objects from the <see cref="Model"/> given by the
        ''' collection of <see cref="ReferenceValue"/> objects within the <paramref name="referenceList"/> object.
        ''' </summary>
        ''' <param name="referenceList">The <see cref="ReferenceValueList"/>, a collection of <see cref="ReferenceValue"/>
        ''' used to get the <see cref="Row"/> objects.</param>
        ''' <param name="rowCollection">The <see cref="RowCollection"/> of <see cref=" Row"/> objects (out).</param>
        ''' <returns>True when at least one of the <paramref name="referenceList"/> objects could be found, False when not.</returns>
        Public Function TryGetTableRows(ByVal referenceList As ReferenceValueList, ByRef rowCollection As RowCollection) As Boolean
            Dim list As RowCollection

            list = Me.GetTableRows(referenceList)

            ' rowCollection is left as the caller passed it when False is returned.
            If (list Is Nothing) Then
                Return False
            Else
                rowCollection = list
                Return True
            End If
        End Function

        ''' <summary>
        ''' Checks if the given <see cref="ReferenceValue"/> points to a valid <see cref="Row"/>
        ''' within the <see cref="Model"/>.
        ''' </summary>
        ''' <param name="reference">The <see cref="ReferenceValue"/> to be checked.</param>
        ''' <returns>True, if <paramref name="reference"/> is pointing to a valid <see cref="Row"/>.</returns>
        Public Function IsValidRowReference(ByVal reference As ReferenceValue) As Boolean
            Me.CheckIfDisposed()
            Dim table As Table

            ' Nothing is a normal input here and gives False, not an exception.
            If (reference Is Nothing) Then
                Return False
            End If

            table = Me.mModel.Tables(reference.TableKeyValue)

            If (table Is Nothing) Then
                Return False
            End If

            ' Membership is checked by RowKey within the referenced table, so the row must exist
            ' in that table, not just somewhere in the model.
            Return table.Rows.Contains(reference.RowKey)
        End Function

        ''' <summary>
        ''' Checks the current <see cref="Model"/> object for a <see cref="Cell"/> matching <paramref name="key"/>
        ''' and retrieves it via <paramref name="item"/>.
        ''' </summary>
        ''' <param name="key">Key to be matched.</param>
        ''' <param name="item">Resulting <see cref="Cell"/> (out).</param>
        ''' <returns>True, if a <see cref="Row"/> and a matching <see cref="Cell"/> was found, False if not.</returns>
        Public Function TryGetCell(ByVal key As CellKey, ByRef item As Cell) As Boolean
            Dim row As Row = Nothing

            If (Me.TryGetTableRow(key, row)) Then
                ' True means only that the row was found. The cell comes from the row's indexer
                ' for the column key and is not checked for a value.
                item = row.Cells(key.ColumnKeyValue)
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Checks the current <see cref="Model"/> object for a <see cref="CellValueBase"/> value matching
        ''' <paramref name="key"/> and retrieves it via <paramref name="item"/>.
        ''' </summary>
        ''' <param name="key">Key to be matched.</param>
        ''' <param name="item">Resulting <see cref="CellValueBase"/> object (out).</param>
        ''' <returns>True, if a <see cref="Row"/> and a matching <see cref="Cell"/> with a value was found, False if not.</returns>
        Public Function TryGetCellValue(ByVal key As CellKey, ByRef item As CellValueBase) As Boolean
            Dim cell As Cell = Nothing
            Dim row As Row = Nothing

            If (Me.TryGetTableRow(key, row)) Then
                cell = row.Cells(key.ColumnKeyValue)

                ' This requires HasValue, whereas GetReferencedValue tests Status against
                ' Available.
                If (cell.HasValue) Then
                    item = cell.Value
                    Return True
                End If

            End If

            Return False
        End Function

        ''' <summary>
        ''' Retrieves a <see cref="CellValueBase"/> from a given <see cref="ReferenceValue"/> and <see cref="ColumnBase"/>
        ''' </summary>
        ''' <param name="reference">The <see cref="ReferenceValue"/> used to retrieve a <see cref="Row"/> via <see cref="GetTableRow(ReferenceValue)"/>.</param>
        ''' <param name="columnKey">The column key to be used with the retrieved <see cref="Row"/>.</param>
        ''' <returns>The value retrieved or Nothing in case of no value for given combination.</returns>
        Public Function GetReferencedValue(ByVal reference As ReferenceValue, ByVal columnKey As String) As CellValueBase
            Me.CheckIfDisposed()
            Dim row As Row
            Dim column As ColumnBase
            Dim cell As Cell

            row = Me.GetTableRow(reference)
            If (row Is Nothing) Then
                Return Nothing
            End If

            ' The column key is resolved in the referenced row's own table, so the same key can
            ' yield different columns for rows of different tables.
            column = row.Table.Columns(columnKey)
            If (column Is Nothing) Then
                Return Nothing
            End If

            cell = row.Cells(column.Key)
            ' Any status other than Available returns Nothing. A caller therefore cannot tell an
            ' unavailable cell from a missing row or column.
            If (cell.Status <> CellStatus.Available) Then
                Return Nothing
            Else
                Return cell.Value
            End If

        End Function

        ''' <summary>
        ''' Retrieves a <see cref="StringValue"/> from a given <see cref="ReferenceValue"/> via
        ''' <see cref="GetReferencedValue"/>.
        ''' </summary>
        ''' <param name="reference">The <see cref="ReferenceValue"/> giving the target <see cref="Row"/>.</param>
        ''' <param name="columnKey">The column key the desired <see cref="StringValue"/> is attached to.</param>
        ''' <returns>The <see cref="StringValue"/> value found, else Nothing.</returns>
        Public Function GetReferencedStringValue(ByVal reference As ReferenceValue, columnKey As String) As StringValue
            Me.CheckIfDisposed()
            Dim cval As CellValueBase = Nothing

            cval = Me.GetReferencedValue(reference, columnKey)

            If (cval IsNot Nothing) Then

                ' A value of another type returns Nothing, the same as a missing value.
                If (TypeOf (cval) Is StringValue) Then
                    Return DirectCast(cval, StringValue)
                End If

            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Retrieves a <see cref="ReferenceValue"/> from a given <see cref="ReferenceValue"/> via
        ''' <see cref="GetReferencedValue"/>.
        ''' </summary>
        ''' <param name="reference">The <see cref="ReferenceValue"/> giving the target <see cref="Row"/>.</param>
        ''' <param name="columnKey">The column key the desired <see cref="ReferenceValue"/> is attached to.</param>
        ''' <returns>The <see cref="ReferenceValue"/> value found, else Nothing.</returns>
        Public Function GetReferencedReferenceValue(ByVal reference As ReferenceValue, columnKey As String) As ReferenceValue
            Me.CheckIfDisposed()
            Dim cval As CellValueBase = Nothing

            cval = Me.GetReferencedValue(reference, columnKey)

            If (cval IsNot Nothing) Then

                ' A value of another type returns Nothing, the same as a missing value.
                If (TypeOf (cval) Is ReferenceValue) Then
                    Return DirectCast(cval, ReferenceValue)
                End If

            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Retrieves a <see cref="ReferenceValueList"/> from a given <see cref="ReferenceValue"/> via
        ''' <see cref="GetReferencedValue"/>.
        ''' </summary>
        ''' <param name="reference">The <see cref="ReferenceValue"/> giving the target <see cref="Row"/>.</param>
        ''' <param name="columnKey">The column key the desired <see cref="ReferenceValueList"/> is attached to.</param>
        ''' <returns>The <see cref="ReferenceValueList"/> value found, else Nothing.</returns>
        Public Function GetReferencedReferenceListValue(ByVal reference As ReferenceValue, columnKey As String) As ReferenceValueList
            Me.CheckIfDisposed()
            Dim cval As CellValueBase = Nothing

            cval = Me.GetReferencedValue(reference, columnKey)

            If (cval IsNot Nothing) Then

                ' A single ReferenceValue in this column is not wrapped into a list; it returns
                ' Nothing.
                If (TypeOf (cval) Is ReferenceValueList) Then
                    Return DirectCast(cval, ReferenceValueList)
                End If

            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Gets a collection of <see cref="ActorKey"/> objects for
        ''' the <see cref="Row"/> given by the <paramref name="rowReference"/> parameter.
        ''' </summary>
        ''' <param name="rowReference">The <see cref="ReferenceValue"/> identifying the <see cref="Row"/>.</param>
        ''' <returns>The actor keys of the row's reference geometry, an empty collection if there is none.</returns>
        Public Function GetActorKeysForRow(ByVal rowReference As ReferenceValue) As ActorKeyCollection
            Me.CheckIfDisposed()
            Dim row As Row

            row = Me.GetTableRow(rowReference)

            If (row IsNot Nothing AndAlso row.HasReferenceGeometry) Then
                Return row.ReferenceGeometry.getTechnicalKeys
            End If

            ' This method never returns Nothing. A missing row, or a row without reference
            ' geometry, gets a fresh empty collection.
            Return New ActorKeyCollection
        End Function

        ''' <summary>
        ''' Sets a String value for each row in <paramref name="rows"/> and column that match to <paramref name="identity"/>.
        ''' </summary>
        ''' <param name="identity">The identity to select the target columns, this will be matched against the column keys of the model's tables.</param>
        ''' <param name="newValue">The value to be set, on Nothing or empty string the value will be removed for the following row/cell combinations.</param>
        ''' <param name="rows">The collection of rows to be checked.</param>
        ''' <returns>The amount of cell values set.</returns>
        Public Function SetStringValueForRows(ByVal identity As IdentityBase, ByVal newValue As String, ByVal rows As IEnumerable(Of Row)) As Integer
            Dim column As ColumnBase = Nothing
            Dim row As Row
            Dim table As Table
            Dim lastTable As Table = Nothing
            Dim changeCount As Integer = 0

            If (identity Is Nothing) Then
                Throw New ArgumentNullException(NameOf(identity), $"Parameter {NameOf(identity)} must not be Nothing.")
            End If

            If (rows Is Nothing) Then
                Throw New ArgumentNullException(NameOf(rows), $"Parameter {NameOf(rows)} must not be Nothing.")
            End If

            ' Rows must not contain Nothing, because each row's Table is read directly. The
            ' helper's model field is not used here; rows are changed through their own tables.
            For Each row In rows
                table = row.Table

                ' The column is looked up again only when the table changes between consecutive
                ' rows. Rows grouped by table cost one lookup per group, while rows from
                ' alternating tables cost one lookup per row.
                If (lastTable Is Nothing OrElse table IsNot lastTable) Then
                    column = table.Columns(identity.Key)
                    lastTable = table
                End If

                ' Rows are skipped without error and not counted when their table has no column
                ' for the identity, or when that column is not a single-value String column.
                If (column IsNot Nothing AndAlso column.ColumnType = ColumnType.String AndAlso column.AggregationType = AggregationType.Single) Then

                    ' Nothing and the empty string both remove the cell value, so an empty string
                    ' is never stored through this method.
                    If (String.IsNullOrEmpty(newValue)) Then
                        row.Cells.Remove(column.Key)
                    Else
                        row.Cells.Add(column.Key, newValue)
                    End If

                    ' Removals are counted as well as assignments, whether or not the cell held a
                    ' value before. The return is the number of cells touched, not the number
                    ' actually changed.
                    changeCount += 1
                End If

            Next

            Return changeCount
        End Function

        ''' <summary>
        ''' Sets a Double value for each row in <paramref name="rows"/> and column that match to <paramref name="identity"/>.
        ''' </summary>
        ''' <param name="identity">The identity to select the target columns, this will be matched against the column keys of the model's tables.</param>
        ''' <param name="newValue">The value to be set, on Nothing the value will be removed for the following row/cell combinations.</param>
        ''' <param name="rows">The collection of rows to be checked.</param>
        ''' <returns>The amount of cell values set.</returns>
        Public Function SetDoubleValueForRows(ByVal identity As IdentityBase, ByVal newValue As System.Nullable(Of Double), ByVal rows As IEnumerable(Of Row)) As Integer
            Dim column As ColumnBase = Nothing
            Dim row As Row
            Dim table As Table
            Dim lastTable As Table = Nothing
            Dim changeCount As Integer = 0

            If (identity Is Nothing) Then
                Throw New ArgumentNullException(NameOf(identity), $"Parameter {NameOf(identity)} must not be Nothing.")
            End If

            If (rows Is Nothing) Then
                Throw New ArgumentNullException(NameOf(rows), $"Parameter {NameOf(rows)} must not be Nothing.")
            End If

            For Each row In rows
                table = row.Table

                If (lastTable Is Nothing OrElse table IsNot lastTable) Then
                    column = table.Columns(identity.Key)
                    lastTable = table
                End If

                ' Only single-value Double columns are written. Columns are matched by column
                ' type, so a MeasureValue column with the same key is skipped.
                If (column IsNot Nothing AndAlso column.ColumnType = ColumnType.Double AndAlso column.AggregationType = AggregationType.Single) Then

                    If (Not newValue.HasValue) Then
                        row.Cells.Remove(column.Key)
                    Else
                        row.Cells.Add(column.Key, newValue.Value)
                    End If

                    ' Counted whether the cell was set or removed, the same as in the String
                    ' variant.
                    changeCount += 1
                End If

            Next

            Return changeCount
        End Function

        ''' <summary>
        ''' Sets an Integer value for each row in <paramref name="rows"/> and column that match to <paramref name="identity"/>.
        ''' </summary>
        ''' <param name="identity">The identity to select the target columns, this will be matched against the column keys of the model's tables.</param>
        ''' <param name="newValue">The value to be set, on Nothing the value will be removed for the following row/cell combinations.</param>
        ''' <param name="rows">The collection of rows to be checked.</param>
        ''' <returns>The amount of cell values set.</returns>
        Public Function SetIntegerValueForRows(ByVal identity As IdentityBase, ByVal newValue As System.Nullable(Of Integer), ByVal rows As IEnumerable(Of Row)) As Integer
            Dim column As ColumnBase = Nothing
            Dim row As Row
            Dim table As Table
            Dim lastTable As Table = Nothing
            Dim changeCount As Integer = 0

            If (identity Is Nothing) Then
                Throw New ArgumentNullException(NameOf(identity), $"Parameter {NameOf(identity)} must not be Nothing.")
            End If

            If (rows Is Nothing) Then
                Throw New ArgumentNullException(NameOf(rows), $"Parameter {NameOf(rows)} must not be Nothing.")
            End If

            For Each row In rows
                table = row.Table

                If (lastTable Is Nothing OrElse table IsNot lastTable) Then
                    column = table.Columns(identity.Key)
                    lastTable = table
                End If

                ' Only single-value Integer columns are written; a Double column with the same key
                ' is skipped.
                If (column IsNot Nothing AndAlso column.ColumnType = ColumnType.Integer AndAlso column.AggregationType = AggregationType.Single) Then

                    If (Not newValue.HasValue) Then
                        row.Cells.Remove(column.Key)
                    Else
                        row.Cells.Add(column.Key, newValue.Value)
                    End If

                    changeCount += 1
                End If

            Next

            Return changeCount
        End Function

        ''' <summary>
        ''' Sets a Boolean value for each row in <paramref name="rows"/> and column that match to <paramref name="identity"/>.
        ''' </summary>
        ''' <param name="identity">The identity to select the target columns, this will be matched against the column keys of the model's tables.</param>
        ''' <param name="newValue">The value to be set, on Nothing the value will be removed for the following row/cell combinations.</param>
        ''' <param name="rows">The collection of rows to be checked.</param>
        ''' <returns>The amount of cell values set.</returns>
        Public Function SetBooleanValueForRows(ByVal identity As IdentityBase, ByVal newValue As Nullable(Of Boolean), ByVal rows As IEnumerable(Of Row)) As Integer
            Dim column As ColumnBase = Nothing
            Dim row As Row
            Dim table As Table
            Dim lastTable As Table = Nothing
            Dim changeCount As Integer = 0

            If (identity Is Nothing) Then
                Throw New ArgumentNullException(NameOf(identity), $"Parameter {NameOf(identity)} must not be Nothing.")
            End If

            If (rows Is Nothing) Then
                Throw New ArgumentNullException(NameOf(rows), $"Parameter {NameOf(rows)} must not be Nothing.")
            End If

            For Each row In rows
                table = row.Table

                If (lastTable Is Nothing OrElse table IsNot lastTable) Then
                    column = table.Columns(identity.Key)
                    lastTable = table
                End If

                ' Only single-value Boolean columns are written; Logical columns are a separate
                ' type and are skipped.
                If (column IsNot Nothing AndAlso column.ColumnType = ColumnType.Boolean AndAlso column.AggregationType = AggregationType.Single) Then

                    If (newValue Is Nothing) Then
                        row.Cells.Remove(column.Key)
                    Else
                        row.Cells.Add(column.Key, newValue.Value)
                    End If

                    changeCount += 1
                End If

            Next

            Return changeCount
        End Function

        ''' <summary>
        ''' Sets a MeasureValue value for each row in <paramref name="rows"/> and column that match to <paramref name="identity"/>.
        ''' </summary>
        ''' <param name="identity">The identity to select the target columns, this will be matched against the column keys of the model's tables.</param>
        ''' <param name="newValue">The value to be set, on Nothing the value will be removed for the following row/cell combinations.</param>
        ''' <param name="rows">The collection of rows to be checked.</param>
        ''' <returns>The amount of cell values set.</returns>
        Public Function SetMeasureValueForRows(ByVal identity As IdentityBase, ByVal newValue As MeasureValue, ByVal rows As IEnumerable(Of Row)) As Integer
            Dim column As ColumnBase = Nothing
            Dim row As Row
            Dim table As Table
            Dim lastTable As Table = Nothing
            Dim changeCount As Integer = 0

            If (identity Is Nothing) Then
                Throw New ArgumentNullException(NameOf(identity), $"Parameter {NameOf(identity)} must not be Nothing.")
            End If

            If (rows Is Nothing) Then
                Throw New ArgumentNullException(NameOf(rows), $"Parameter {NameOf(rows)} must not be Nothing.")
            End If

            For Each row In rows
                table = row.Table

                If (lastTable Is Nothing OrElse table IsNot lastTable) Then
                    column = table.Columns(identity.Key)
                    lastTable = table
                End If

                ' Only single-value MeasureValue columns are written. The given value is stored as
                ' it stands, with no unit conversion for the target column.
                If (column IsNot Nothing AndAlso column.ColumnType = ColumnType.MeasureValue AndAlso column.AggregationType = AggregationType.Single) Then

                    If (newValue Is Nothing) Then
                        row.Cells.Remove(column.Key)
                    Else
                        row.Cells.Add(column.Key, newValue)
                    End If

                    changeCount += 1
                End If

            Next

            Return changeCount
        End Function

        ''' <summary>
        ''' Converts the given <see cref="Cell"/> object to a <see cref="CellValueBase"/> guessing the target column type.
        ''' </summary>
        ''' <param name="sourceCell">The <see cref="Cell"/> that should be converted.</param>
        ''' <param name="targetColumn">Target <see cref="ColumnBase"/> the result should fit into.</param>
        ''' <param name="result">The <see cref="CellValueBase"/> that is converted (and Nothing means the converted value is Nothing - not that the conversion happens to be unsuccessful.</param>
        ''' <returns>True on successful conversion, False if not.</returns>
        ''' <remarks>
        ''' In case the successful conversion results in the return value of True but the <paramref name="result"/> parameter set to Nothing (null)
        ''' the <paramref name="sourceCell"/> contains invalid or no data and should be treated as Nothing (null).
        ''' </remarks>
        Public Shared Function TryConvertSingleCellValue(ByVal sourceCell As Cell, ByVal targetColumn As ColumnBase, ByRef result As CellValueBase) As Boolean

            ' Measure columns pass their unit as the target with no source unit. A measure cell is
            ' therefore returned unconverted, and a Double cell becomes a measure value in the
            ' column's unit without rescaling.
            If (TypeOf (targetColumn) Is MeasureValueColumnBase) Then
                Return ModelHelper.TryConvertSingleCellValueInternal(sourceCell, targetColumn.ColumnType, Nothing, DirectCast(targetColumn, MeasureValueColumnBase).Unit, result)
            End If

            Return ModelHelper.TryConvertSingleCellValueInternal(sourceCell, targetColumn.ColumnType, Nothing, Nothing, result)
        End Function

        ''' <summary>
        ''' Converts the given <see cref="Cell"/> object to a <see cref="CellValueBase"/>.
        ''' </summary>
        ''' <param name="sourceCell">The <see cref="Cell"/> that should be converted.</param>
        ''' <param name="targetColumnType">The target <see cref="ColumnType"/> the result should fit into.</param>
        ''' <param name="result">The <see cref="CellValueBase"/> that is converted (and Nothing means the converted value is Nothing - not that the conversion happens to be unsuccessful.</param>
        ''' <returns>True on successful conversion, False if not.</returns>
        ''' <remarks>
        ''' In case the successful conversion results in the return value of True but the <paramref name="result"/> parameter set to Nothing (null)
        ''' the <paramref name="sourceCell"/> contains invalid or no data and should be treated as Nothing (null).
        ''' </remarks>
        Public Shared Function TryConvertSingleCellValue(ByVal sourceCell As Cell, ByVal targetColumnType As ColumnType, ByRef result As CellValueBase) As Boolean
            Return ModelHelper.TryConvertSingleCellValueInternal(sourceCell, targetColumnType, Nothing, Nothing, result)
        End Function

        ''' <summary>
        ''' Converts the given <see cref="Cell"/> object to a <see cref="CellValueBase"/>.
        ''' </summary>
        ''' <param name="sourceCell">The <see cref="Cell"/> that should be converted.</param>
        ''' <param name="targetUnit">The target <see cref="UnitDefinitionBase"/> for a <see cref="MeasureValue"/> instance.</param>
        ''' <param name="result">The <see cref="CellValueBase"/> that is converted (and Nothing means the converted value is Nothing - not that the conversion happens to be unsuccessful.</param>
        ''' <returns>True on successful conversion, False if not.</returns>
        ''' <remarks>
        ''' In case the successful conversion results in the return value of True but the <paramref name="result"/> parameter set to Nothing (null)
        ''' the <paramref name="sourceCell"/> contains invalid or no data and should be treated as Nothing (null).
        ''' </remarks>
        Public Shared Function TryConvertSingleCellValue(ByVal sourceCell As Cell, ByVal targetUnit As UnitDefinitionBase, ByRef result As CellValueBase) As Boolean
            ' The source unit defaults to targetUnit, so a measure cell is not rescaled. To
            ' convert between units, pass the source unit explicitly through the four-argument
            ' overload.
            Return ModelHelper.TryConvertSingleCellValueInternal(sourceCell, ColumnType.MeasureValue, Nothing, targetUnit, result)
        End Function

        ''' <summary>
        ''' Converts the given <see cref="Cell"/> object to a <see cref="CellValueBase"/>.
        ''' </summary>
        ''' <param name="sourceCell">The <see cref="Cell"/> that should be converted.</param>
        ''' <param name="sourceUnit">The source <see cref="UnitDefinitionBase"/> for a <see cref="MeasureValue"/> instance.</param>
        ''' <param name="targetUnit">The target <see cref="UnitDefinitionBase"/> for a <see cref="MeasureValue"/> instance.</param>
        ''' <param name="result">The <see cref="CellValueBase"/> that is converted (and Nothing means the converted value is Nothing - not that the conversion happens to be unsuccessful.</param>
        ''' <returns>True on successful conversion, False if not.</returns>
        ''' <remarks>
        ''' In case the successful conversion results in the return value of True but the <paramref name="result"/> parameter set to Nothing (null)
        ''' the <paramref name="sourceCell"/> contains invalid or no data and should be treated as Nothing (null).
        ''' </remarks>
        Public Shared Function TryConvertSingleCellValue(ByVal sourceCell As Cell, ByVal sourceUnit As UnitDefinitionBase, ByVal targetUnit As UnitDefinitionBase, ByRef result As CellValueBase) As Boolean
            Return ModelHelper.TryConvertSingleCellValueInternal(sourceCell, ColumnType.MeasureValue, sourceUnit, targetUnit, result)
        End Function

        ''' <summary>
        ''' Converts the given <see cref="Cell"/> object to a <see cref="CellValueBase"/> of the given target column type,
        ''' converting measure values between the given units where needed.
        ''' </summary>
        ''' <param name="sourceCell">The <see cref="Cell"/> that should be converted.</param>
        ''' <param name="targetColumnType">The target <see cref="ColumnType"/> the result should fit into.</param>
        ''' <param name="sourceUnit">The source <see cref="UnitDefinitionBase"/> or Nothing to use the <paramref name="targetUnit"/>.</param>
        ''' <param name="targetUnit">The target <see cref="UnitDefinitionBase"/> or Nothing.</param>
        ''' <param name="result">The <see cref="CellValueBase"/> that is converted (and Nothing means the converted value is Nothing - not that the conversion happens to be unsuccessful.</param>
        ''' <returns>True on successful conversion, False if not.</returns>
        ''' <remarks>
        ''' In case the successful conversion results in the return value of True but the <paramref name="result"/> parameter set to Nothing (null)
        '''  the <paramref name="sourceCell"/> contains invalid or no data and should be treated as Nothing (null).
        ''' </remarks>
        ''' <exception cref="ArgumentException">When the column of <paramref name="sourceCell"/> is not a single value column.</exception>
        Private Shared Function TryConvertSingleCellValueInternal(ByVal sourceCell As Cell, ByVal targetColumnType As ColumnType,
                                                                  ByVal sourceUnit As UnitDefinitionBase, ByVal targetUnit As UnitDefinitionBase,
                                                                  ByRef result As CellValueBase) As Boolean
            Dim dbl As Double
            Dim int As Integer
            Dim x As Double
            Dim y As Double
            Dim column As ColumnBase
            Dim txt As String
            Dim val As String

            column = sourceCell.Column

            ' Defaulting the source unit to the target unit means that when only a target unit is
            ' given, a measure value is treated as already being in that unit and is returned
            ' unconverted. For example, the ColumnBase overload passes Nothing as the source unit,
            ' so copying a measure cell into a measure column never rescales it.
            If (sourceUnit Is Nothing) Then
                sourceUnit = targetUnit
            End If

            ' This check runs before the empty-cell check, so a multi-value column throws even
            ' when the cell holds nothing.
            If (column.AggregationType <> AggregationType.Single) Then
                Throw New ArgumentException("Only cells of single value columns can be converted.", "sourceCell")
            End If

            ' An empty cell counts as a successful conversion to Nothing. Callers must test result
            ' for Nothing after a True return, not only the return value.
            If (Not sourceCell.HasValue) Then
                result = Nothing
                Return True
            End If

            If (column.ColumnType = targetColumnType) Then

                ' Units are compared by reference with Is. Two distinct unit instances that
                ' describe the same unit still go through ConvertMeasureValue. Only the same
                ' instance, or no units at all, passes the stored value straight through.
                If (targetColumnType <> ColumnType.MeasureValue OrElse sourceUnit Is targetUnit) Then
                    result = sourceCell.Value
                    Return True
                End If

                ' Same column type with differing units: the stored number is taken as being in
                ' sourceUnit and rescaled to targetUnit.
                y = DirectCast(sourceCell.Value, MeasureValue).Value
                x = Application.UnitUtility.ConvertMeasureValue(y, sourceUnit, targetUnit)
                result = New MeasureValue(x)
                Return True
            End If

            Select Case (targetColumnType)

                Case ColumnType.Double

                    Select Case (column.ColumnType)

                        Case ColumnType.Integer
                            ' Every Integer fits exactly in a Double, so this widening never loses
                            ' precision.
                            result = New DoubleValue(DirectCast(sourceCell.Value, IntegerValue).Value)
                            Return True

                        Case ColumnType.Logical, ColumnType.Reference, ColumnType.ReferencedBy
                            Return False

                        Case ColumnType.MeasureValue
                            ' The unit is dropped and the number is taken as stored, with no
                            ' conversion to any unit.
                            result = New DoubleValue(DirectCast(sourceCell.Value, MeasureValue).Value)
                            Return True

                        Case ColumnType.String

                            ' Text that cannot be read as a number makes the whole conversion fail
                            ' with False and leaves result untouched.
                            If (Application.TryGetDoubleFromString(DirectCast(sourceCell.Value, StringValue).Value, dbl)) Then
                                result = New DoubleValue(dbl)
                                Return True
                            Else
                                Return False
                            End If

                    End Select

                Case ColumnType.Integer

                    Select Case (column.ColumnType)

                        Case ColumnType.Double
                            ' CInt rounds half to even and throws OverflowException outside the
                            ' Integer range: 2.5 becomes 2, 3.5 becomes 4, -1.5 becomes -2, and
                            ' 3e10 throws.
                            result = New IntegerValue(CInt(DirectCast(sourceCell.Value, DoubleValue).Value))
                            Return True

                        Case ColumnType.Logical

                            Select Case (DirectCast(sourceCell.Value, LogicalValue).Value)

                                Case LogicalType.True
                                    result = New IntegerValue(1)

                                Case LogicalType.False
                                    result = New IntegerValue(0)

                                ' Unknown has no integer form, so the conversion succeeds with a
                                ' Nothing result, which callers treat as an empty value.
                                Case LogicalType.Unknown
                                    result = Nothing

                            End Select

                            Return True

                        Case ColumnType.Integer, ColumnType.Reference, ColumnType.ReferencedBy
                            Return False

                        Case ColumnType.String

                            ' Integer.TryParse uses the current culture and the default integer
                            ' style. Surrounding whitespace and a leading sign are accepted, so "
                            ' -42 " gives -42. Text such as "12.0" or "1,000", or a value beyond
                            ' the Integer range, returns False.
                            If (Integer.TryParse(DirectCast(sourceCell.Value, StringValue).Value, int)) Then
                                result = New IntegerValue(int)
                                Return True
                            Else
                                Return False
                            End If

                        Case ColumnType.Boolean

                            ' True maps to 1 and False maps to 0.
                            If (DirectCast(sourceCell.Value, BooleanValue).Value) Then
                                result = New IntegerValue(1)
                                Return True
                            Else
                                result = New IntegerValue(0)
                                Return True
                            End If

                        Case ColumnType.MeasureValue
                            ' Same rounding as the Double case. The stored measure number is
                            ' rounded half to even with no unit applied, and values outside the
                            ' Integer range throw OverflowException.
                            result = New IntegerValue(CInt(DirectCast(sourceCell.Value, MeasureValue).Value))
                            Return True

                    End Select

                Case ColumnType.Boolean

                    Select Case (column.ColumnType)

                        Case ColumnType.String
                            txt = DirectCast(sourceCell.Value, StringValue).Value
                            val = txt.Trim.ToLower

                            ' Only "true" and "yes" after trimming and lower-casing give True.
                            ' Every other text, including "no", "1", "maybe" and the empty string,
                            ' gives False, so this conversion never fails.
                            If (val = "true" OrElse val = "yes") Then
                                result = New BooleanValue(True)
                            Else
                                result = New BooleanValue(False)
                            End If

                            Return True

                        Case ColumnType.Integer
                            int = DirectCast(sourceCell.Value, IntegerValue).Value

                            ' Only positive values count as True: 1 and 7 give True, while 0 and
                            ' -3 give False.
                            If (int > 0) Then
                                result = New BooleanValue(True)
                                Return True
                            Else
                                result = New BooleanValue(False)
                                Return True
                            End If

                        Case ColumnType.Double
                            dbl = DirectCast(sourceCell.Value, DoubleValue).Value

                            ' Only strictly positive values count as True: 0.001 gives True, while
                            ' 0.0 and -0.5 give False. NaN also gives False, because every
                            ' comparison with NaN is false.
                            If (dbl > 0) Then
                                result = New BooleanValue(True)
                                Return True
                            Else
                                result = New BooleanValue(False)
                                Return True
                            End If

                        Case ColumnType.Logical

                            Select Case (DirectCast(sourceCell.Value, LogicalValue).Value)

                                Case LogicalType.False
                                    result = New BooleanValue(False)

                                Case LogicalType.True
                                    result = New BooleanValue(True)

                                ' Unknown maps to Nothing with a True return, the same convention
                                ' used for an empty source cell.
                                Case LogicalType.Unknown
                                    result = Nothing

                            End Select

                            Return True

                    End Select

                Case ColumnType.Logical

                    Select Case (column.ColumnType)

                        Case ColumnType.Boolean

                            If (DirectCast(sourceCell.Value, BooleanValue).Value) Then
                                result = New LogicalValue(LogicalType.True)
                                Return True
                            Else
                                result = New LogicalValue(LogicalType.False)
                                Return True
                            End If

                        Case ColumnType.Double
                            dbl = DirectCast(sourceCell.Value, DoubleValue).Value

                            ' Same threshold as the Boolean target: values above zero are True,
                            ' and zero, negatives and NaN are False. Unknown is never produced
                            ' from a number.
                            If (dbl > 0) Then
                                result = New LogicalValue(LogicalType.True)
                                Return True
                            Else
                                result = New LogicalValue(LogicalType.False)
                                Return True
                            End If

                        Case ColumnType.Integer
                            int = DirectCast(sourceCell.Value, IntegerValue).Value

                            If (int > 0) Then
                                result = New LogicalValue(LogicalType.True)
                                Return True
                            Else
                                result = New LogicalValue(LogicalType.False)
                                Return True
                            End If

                        Case ColumnType.Logical
                            Return False

                        Case ColumnType.String
                            txt = DirectCast(sourceCell.Value, StringValue).Value
                            val = txt.Trim.ToLower

                            ' Unlike the Boolean target, text here maps three ways: "true" or
                            ' "yes" to True, "false" or "no" to False, and anything else,
                            ' including "1" or "", to Unknown rather than False.
                            If (val = "true" OrElse val = "yes") Then
                                result = New LogicalValue(LogicalType.True)
                            ElseIf (val = "false" OrElse val = "no") Then
                                result = New LogicalValue(LogicalType.False)
                            Else
                                result = New LogicalValue(LogicalType.Unknown)
                            End If

                            Return True

                    End Select

                Case ColumnType.MeasureValue

                    Select Case (column.ColumnType)

                        ' The integer is wrapped as a measure value as it stands. Neither
                        ' sourceUnit nor targetUnit is applied on this path, unlike the Double
                        ' case below.
                        Case ColumnType.Integer
                            result = New MeasureValue(CDbl(DirectCast(sourceCell.Value, IntegerValue).Value))
                            Return True

                        Case ColumnType.Double

                            ' Without a target unit, or when both units are the same instance, the
                            ' number is stored unchanged. After the default at the top, sourceUnit
                            ' is never Nothing when targetUnit is set.
                            If (targetUnit Is Nothing OrElse sourceUnit Is targetUnit) Then
                                result = New MeasureValue(DirectCast(sourceCell.Value, DoubleValue).Value)
                                Return True
                            End If

                            y = DirectCast(sourceCell.Value, DoubleValue).Value
                            x = Application.UnitUtility.ConvertMeasureValue(y, sourceUnit, targetUnit)
                            result = New MeasureValue(x)
                            Return True

                    End Select

                Case ColumnType.String

                    If (column.ColumnType = ColumnType.MeasureValue) Then
                        ' The measure text is formatted for targetUnit, which is Nothing when the
                        ' caller passed no unit.
                        result = New StringValue(DirectCast(sourceCell.Value, MeasureValue).ToString(targetUnit))
                        Return True
                    Else
                        ' Every other source type uses its value's own ToString, so this branch
                        ' always succeeds for a cell with a value.
                        result = New StringValue(sourceCell.Value.ToString)
                        Return True
                    End If

            End Select

            ' Every source and target pairing without its own Case ends here, for example Boolean
            ' to Double or Reference to anything. In that case result is left as the caller passed
            ' it.
            Return False
        End Function

        ''' <summary>
        ''' Clears the cell value of the given <paramref name="identity"/> for all <see cref="Row"/> objects
        ''' given by the <paramref name="rows"/> collection.
        ''' </summary>
        ''' <param name="identity">The identity defining the column to be cleared.</param>
        ''' <param name="rows">The collection of <see cref="Row"/> objects to be cleared.</param>
        ''' <returns>The amount of cells cleared.</returns>
        ''' <exception cref="ArgumentNullException">When either <paramref name="identity"/> or <paramref name="rows"/> are Nothing (null).</exception>
        Public Function ClearCells(ByVal identity As IdentityBase, ByVal rows As IEnumerable(Of Row)) As Integer
            Dim column As ColumnBase
            Dim row As Row
            Dim cellCount As Integer
            Dim suspended As Boolean

            If (identity Is Nothing) Then
                Throw New ArgumentNullException(NameOf(identity), $"Parameter {NameOf(identity)} must not be Nothing.")
            End If

            If (rows Is Nothing) Then
                Throw New ArgumentNullException(NameOf(rows), $"Parameter {NameOf(rows)} must not be Nothing.")
            End If

            ' Events are suspended only if they were not already, and in that case only they are
            ' resumed at the end. A caller that suspended events itself therefore keeps them
            ' suspended after this returns.
            If (Me.mModel.IsSuspendedEvents) Then
                suspended = True
            Else
                Me.mModel.SuspendEvents(True)
            End If

            cellCount = 0

            For Each row In rows
                ' The column is looked up for each row because rows may belong to different
                ' tables. A row whose table has no column for the identity is skipped.
                column = row.Table.Columns(identity.Key)

                If (column IsNot Nothing) Then

                    ' Only cells that actually held a value are counted, unlike the Set methods,
                    ' which count every matching row.
                    If (row.Cells.Remove(column.Key)) Then
                        cellCount += 1
                    End If

                End If

            Next

            If (Not suspended) Then
                Me.mModel.ResumeEvents()
            End If

            Return cellCount
        End Function
#End Region

    End Class

End Namespace
