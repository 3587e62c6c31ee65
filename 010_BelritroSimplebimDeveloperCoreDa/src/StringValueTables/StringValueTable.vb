' Interns string cell values so that each distinct text maps to one StringValue with a numeric
' index, and records which cells hold it in a DataCellChangeTracker. Two dictionaries point at the
' same trackers, one keyed by text and one by index. The empty string is kept apart: one
' StringValue is built at construction, and its tracker is created on first use and sits only in
' the index dictionary. Register and RegisterByIndex attach cells, Unregister detaches them, and
' RemoveUnusedValues and RemoveModel drop trackers left without cells. FindRows matches the stored
' texts against string operators to collect rows for each column identity.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports CellChangeTrackers

Namespace Global.StringValueTables
    Friend Class StringValueTable

#Region "Member Variables"
        ''' <summary>
        ''' Holds every non-empty text. The empty string never becomes a key here, so code that
        ''' scans or looks up by text has to handle the empty entry separately.
        ''' </summary>
        Private _entriesByText As ChainedBigDictionary(Of String, DataCellChangeTracker)
        ''' <summary>
        ''' Holds the same trackers as _entriesByText, plus the empty entry once it has been
        ''' created.
        ''' </summary>
        Private _entriesByIndex As ChainedBigDictionary(Of Integer, DataCellChangeTracker)
        Private _emptyValue As Object
        ''' <summary>
        ''' Stays Nothing until the first empty text is registered. It is typed Object and cast to
        ''' DataCellChangeTracker wherever it is used.
        ''' </summary>
        Private _emptyEntry As Object
        ''' <summary>
        ''' Shared by all instances. Indexes therefore keep rising across every table in the process
        ''' rather than restarting for each one.
        ''' </summary>
        Private Shared _lastIndex As Integer
        Private _disposed As Boolean
#End Region

#Region "Constructors"
        Friend Sub New()
            _entriesByText = New ChainedBigDictionary(Of String, DataCellChangeTracker)(1021)
            _entriesByIndex = New ChainedBigDictionary(Of Integer, DataCellChangeTracker)(1021)
            _emptyValue = New StringValue(String.Empty)
            ' The empty value takes the counter without incrementing it, and Register increments
            ' before assigning. For example, a table built when the counter is 0 gets empty index
            ' 0, then "a" gets 1 and "b" gets 2.
            CType(_emptyValue, StringValue).Index = _lastIndex
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Returns the single shared StringValue for the text and adds the cell to its tracker.
        ''' Registering "x" twice returns the same object both times, and its tracker then holds
        ''' both cells.
        ''' </summary>
        Friend Function Register(ByRef cell As Cell, text As String) As StringValue
            Dim value As StringValue
            Dim entry As DataCellChangeTracker
            Dim cellValue As CellValueBase
            value = Nothing
            entry = Nothing
            ' A Nothing text returns Nothing and the cell is not tracked. Past this check,
            ' IsNullOrEmpty can only be true for an empty string.
            If text Is Nothing Then
                Return Nothing
            End If
            If String.IsNullOrEmpty(text) Then
                If _emptyEntry Is Nothing Then
                    cellValue = CType(_emptyValue, CellValueBase)
                    _emptyEntry = New DataCellChangeTracker(cellValue)
                    _entriesByIndex.Add(CType(_emptyValue, StringValue).Index, CType(_emptyEntry, DataCellChangeTracker))
                End If
                CType(_emptyEntry, DataCellChangeTracker).AddCell(cell)
                Return CType(_emptyValue, StringValue)
            End If
            ' If the text is new, one tracker is created and added to both dictionaries under its
            ' text and its new index, so the two maps stay in step.
            If Not _entriesByText.TryGetValue(text, entry) Then
                value = New StringValue(text)
                _lastIndex += 1
                value.Index = _lastIndex
                cellValue = value
                entry = New DataCellChangeTracker(cellValue)
                _entriesByText.Add(text, entry)
                _entriesByIndex.Add(value.Index, entry)
            Else
                value = CType(entry.ClientValue, StringValue)
            End If
            entry.AddCell(cell)
            Return value
        End Function

        ''' <summary>
        ''' Used when only a stored index is known. An unknown index reports a warning and returns
        ''' Nothing, and the cell is then not tracked.
        ''' </summary>
        Friend Function RegisterByIndex(ByRef cell As Cell, index As Integer) As StringValue
            Dim entry As DataCellChangeTracker
            entry = Nothing
            If Not _entriesByIndex.TryGetValue(index, entry) Then
                Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(String.Empty, index))
                Return Nothing
            End If
            entry.AddCell(cell)
            Return CType(entry.ClientValue, StringValue)
        End Function

        ''' <summary>
        ''' Only an Available cell that holds a StringValue is detached. The lookup is by text, so a
        ''' cell holding the empty value is not found here and the call returns False.
        ''' </summary>
        Friend Function Unregister(ByRef cell As Cell) As Boolean
            Dim value As StringValue
            Dim entry As DataCellChangeTracker
            Dim removed As Boolean
            entry = Nothing
            If cell Is Nothing Then
                Return False
            End If
            If cell.Status <> CellStatus.Available Then
                Return False
            End If
            If Not TypeOf cell.Value Is StringValue Then
                Return False
            End If
            value = CType(cell.Value, StringValue)
            If _entriesByText.TryGetValue(value.Value, entry) Then
                entry.RemoveCell(cell)
                removed = True
                Return removed
            End If
            Return False
        End Function

        ''' <summary>
        ''' The matching keys and indexes are collected first and removed afterwards, so neither
        ''' dictionary changes while it is being enumerated. The empty entry is never dropped here
        ''' because it is not in _entriesByText.
        ''' </summary>
        Friend Sub RemoveUnusedValues()
            Dim keys As List(Of String)
            Dim indices As List(Of Integer)
            Dim pair As KeyValuePair(Of String, DataCellChangeTracker)
            Dim key As String
            Dim index As Integer
            keys = New List(Of String)
            indices = New List(Of Integer)
            For Each pair In _entriesByText
                If pair.Value.IsEmpty Then
                    keys.Add(pair.Key)
                    indices.Add(CType(pair.Value.ClientValue, StringValue).Index)
                End If
            Next
            For Each key In keys
                _entriesByText.Remove(key)
            Next
            For Each index In indices
                _entriesByIndex.Remove(index)
            Next
        End Sub

        ''' <summary>
        ''' ClearModel is called on every tracker before any removal. Trackers left with no cells
        ''' are then dropped from the text dictionary, and when all of them are empty a single Clear
        ''' replaces the removals.
        ''' </summary>
        Friend Sub RemoveModel(model As Model)
            Dim pair As KeyValuePair(Of String, DataCellChangeTracker)
            Dim key As String
            Dim unusedKeys As List(Of String)
            Dim entry As DataCellChangeTracker
            unusedKeys = New List(Of String)
            For Each pair In _entriesByText
                key = pair.Key
                entry = pair.Value
                entry.ClearModel(model)
                If entry.IsEmpty Then
                    unusedKeys.Add(key)
                End If
            Next
            If unusedKeys.Count = _entriesByText.Count Then
                _entriesByText.Clear()
                Return
            End If
            For Each key In unusedKeys
                _entriesByText.Remove(key)
            Next
        End Sub

        ''' <summary>
        ''' Gathers rows whose cells, for the given model and column identities, hold texts matching
        ''' the search values. The empty entry is tested as String.Empty. When tables is non-empty,
        ''' rows outside those tables are removed.
        ''' </summary>
        Friend Function FindRows(values As System.Collections.ObjectModel.ReadOnlyCollection(Of String) _
                                  , stringOperator As StringOperator, matchAll As Boolean, caseSensitive As Boolean, model As Model _
                                  , columnIdentities As System.Collections.ObjectModel.ReadOnlyCollection(Of IdentityBase) _
                                  , tables As TableCollection) As RowCollection
            Dim isFirst As Boolean
            Dim text As String
            Dim entry As DataCellChangeTracker
            Dim included As Boolean
            Dim pair As KeyValuePair(Of String, DataCellChangeTracker)
            Dim identityRows As RowCollection
            Dim entryRows As RowCollection
            isFirst = True
            Dim result As New RowCollection
            ' Under matchAll, a text qualifies only if it matches every search value, and the rows
            ' for each identity are then intersected. With an empty values list, every included
            ' text qualifies.
            If matchAll Then
                For Each id As IdentityBase In columnIdentities
                    identityRows = New RowCollection()
                    For Each pair In _entriesByText
                        text = pair.Key
                        included = False
                        ' With tables given, HasChangedIdentity is checked first so that trackers
                        ' with nothing relevant for the identity are skipped before the string
                        ' matching.
                        If tables.Count > 0 Then
                            entry = pair.Value
                            included = entry.HasChangedIdentity(model, id, tables)
                        Else
                            included = True
                        End If
                        If included Then
                            Dim mismatch As Boolean = False
                            For Each v As String In values
                                If Not Engine.ResolveStringMatch(text, stringOperator, caseSensitive, v) Then
                                    mismatch = True
                                    Exit For
                                End If
                            Next
                            If Not mismatch Then
                                entry = pair.Value
                                entryRows = entry.GetChangedRowsByIdentity(model, id)
                                If tables.Count > 0 AndAlso entryRows.Count > 0 Then
                                    RemoveRowsOutsideTables(entryRows, tables)
                                End If
                                identityRows.Merge(entryRows)
                            End If
                        End If
                    Next
                    If _emptyEntry IsNot Nothing Then
                        If tables.Count = 0 OrElse CType(_emptyEntry, DataCellChangeTracker).HasChangedIdentity(model, id, tables) Then
                            Dim mismatch As Boolean = False
                            For Each v As String In values
                                If Not Engine.ResolveStringMatch(String.Empty, stringOperator, caseSensitive, v) Then
                                    mismatch = True
                                    Exit For
                                End If
                            Next
                            If Not mismatch Then
                                entryRows = CType(_emptyEntry, DataCellChangeTracker).GetChangedRowsByIdentity(model, id)
                                If tables.Count > 0 AndAlso entryRows.Count > 0 Then
                                    RemoveRowsOutsideTables(entryRows, tables)
                                End If
                                identityRows.Merge(entryRows)
                            End If
                        End If
                    End If
                    ' The first identity seeds the result. Later identities intersect only when
                    ' they produced rows, so an identity with no matches leaves the result
                    ' unchanged. For example, rows {r1,r2} from A intersected with {r2} from B
                    ' give {r2}, but B with no rows keeps {r1,r2}.
                    If isFirst Then
                        isFirst = False
                        result = identityRows
                    ElseIf identityRows.Count > 0 Then
                        result.Intersect(identityRows)
                    End If
                Next
            Else
                ' Without matchAll, any value matching under any identity contributes rows, and
                ' all of them are merged into the result.
                For Each id As IdentityBase In columnIdentities
                    For Each s As String In values
                        identityRows = New RowCollection()
                        ' An empty search value with Equal can only match the empty entry, so its
                        ' rows are taken directly without scanning.
                        If String.IsNullOrEmpty(s) AndAlso stringOperator = StringOperator.Equal Then
                            If _emptyEntry IsNot Nothing Then
                                identityRows = CType(_emptyEntry, DataCellChangeTracker).GetChangedRowsByIdentity(model, id)
                            End If
                        ElseIf stringOperator = StringOperator.Equal And caseSensitive Then
                            If _entriesByText.ContainsKey(s) Then
                                entry = _entriesByText(s)
                                identityRows = entry.GetChangedRowsByIdentity(model, id)
                            End If
                        Else
                            For Each pair In _entriesByText
                                text = pair.Key
                                If Engine.ResolveStringMatch(text, stringOperator, caseSensitive, s) Then
                                    entry = pair.Value
                                    entryRows = entry.GetChangedRowsByIdentity(model, id)
                                    identityRows.Merge(entryRows)
                                End If
                            Next
                            If _emptyEntry IsNot Nothing Then
                                If Engine.ResolveStringMatch(String.Empty, stringOperator, caseSensitive, s) Then
                                    entryRows = CType(_emptyEntry, DataCellChangeTracker).GetChangedRowsByIdentity(model, id)
                                    identityRows.Merge(entryRows)
                                End If
                            End If
                        End If
                        ' The table filter is applied after the union of matches for this value
                        ' and identity.
                        If tables.Count > 0 AndAlso identityRows.Count > 0 Then
                            RemoveRowsOutsideTables(identityRows, tables)
                        End If
                        If identityRows.Count > 0 Then
                            result.Merge(identityRows)
                        End If
                    Next
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Unlike RegisterByIndex, there is no check for an unknown index, so the caller must pass
        ''' an index that is registered.
        ''' </summary>
        Friend Function GetValue(index As Integer) As StringValue
            Return CType(_entriesByIndex(index).ClientValue, StringValue)
        End Function

        Friend Function GetText(index As Integer) As String
            Return CType(_entriesByIndex(index).ClientValue, StringValue).Value
        End Function

        ''' <summary>
        ''' Returns -1 when the text is not a key, which includes the empty string.
        ''' </summary>
        Friend Function GetIndex(text As String) As Integer
            Dim entry As DataCellChangeTracker = Nothing
            If Not _entriesByText.TryGetValue(text, entry) Then
                Return -1
            End If
            Return CType(entry.ClientValue, StringValue).Index
        End Function

        ''' <summary>
        ''' Rejects empty or Nothing text before the lookup. When the result is False, index is left
        ''' unchanged.
        ''' </summary>
        Friend Function TryGetIndex(text As String, ByRef index As Integer) As Boolean
            Dim entry As DataCellChangeTracker
            entry = Nothing
            If String.IsNullOrEmpty(text) Then
                Return False
            End If
            If Not _entriesByText.TryGetValue(text, entry) Then
                Return False
            End If
            index = CType(entry.ClientValue, StringValue).Index
            Return True
        End Function

        ''' <summary>
        ''' Fixed at construction from the shared counter.
        ''' </summary>
        Friend ReadOnly Property EmptyValueIndex As Integer
            Get
                Return CType(_emptyValue, StringValue).Index
            End Get
        End Property

        Friend ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Rows are collected first and subtracted afterwards, so the collection is not modified
        ''' while it is being enumerated.
        ''' </summary>
        Private Sub RemoveRowsOutsideTables(rows As RowCollection, tables As TableCollection)
            Dim row As Row
            Dim outside As RowCollection
            outside = New RowCollection()
            For Each row In rows
                If Not tables.Contains(row.Table) Then
                    outside.Add(row)
                End If
            Next
            rows.Subtract(outside)
        End Sub
#End Region

        ''' <summary>
        ''' A second call does nothing because of the _disposed flag. The dictionaries are set to
        ''' Nothing, so other members must not be called after this.
        ''' </summary>
        Friend Sub Dispose()
            If Not IsDisposed Then
                _entriesByText.Clear()
                _entriesByText = Nothing
                _entriesByIndex.Clear()
                _entriesByIndex = Nothing
                _disposed = True
            End If
        End Sub

    End Class
End Namespace
