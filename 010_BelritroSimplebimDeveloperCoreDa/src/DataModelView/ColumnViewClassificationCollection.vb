' Keeps, for one TableView, which columns carry which classifications, as a map from each
' classification key value to the set of column key values that hold it. Every add and remove goes
' through one private helper, which also raises or lowers the model view's per-classification
' counters. The public Add and Remove overloads then send a single batch notification for all the
' columns that actually changed. Adds only accept columns in the parent's in-scope set, while
' lookups only return columns that the parent currently filters in. Dispose releases the map, and
' after that every public operation that checks the disposed flag throws ObjectDisposedException.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Public NotInheritable Class ColumnViewClassificationCollection

#Region "Fields"

        ''' <summary>
        ''' The <see cref="TableView"/> hosting this classification 
        ''' collection.
        ''' </summary>
        Private _parent As TableView

        ''' <summary>
        ''' The internal collection to store all column view classifications.
        ''' </summary>
        ''' <remarks>
        ''' They keys of this collection are <see cref="ClassificationBase.KeyValue"/>.
        ''' The values of this collection are collections of <see cref="ColumnView.KeyValue"/>.
        ''' </remarks>
        Private _columnClassifications As Dictionary(Of Integer, HashSet(Of Integer))

        ''' <summary>
        ''' Saves whether this collection has been disposed or not.
        ''' </summary>
        Private _disposed As Boolean

#End Region

#Region "Constructor"


        ''' <summary>
        ''' Starts with an empty map, so IsEmpty is True until the first pair is added or stored
        ''' data is loaded.
        ''' </summary>
        Friend Sub New(parent As TableView)
            _parent = parent
            _columnClassifications = New Dictionary(Of Integer, HashSet(Of Integer))
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Writes the classification count, then for each classification its key, its column count
        ''' and each column key. For example, {5: {1, 2}} writes 1, 5, 2, 1, 2. The order follows
        ''' the enumeration order of the dictionary and its sets.
        ''' </summary>
        Friend Sub ToStream(writer As Serialization.StreamSectionWriter)
            writer.write(_columnClassifications.Count)
            For Each kvp In _columnClassifications
                Dim key = kvp.Key
                Dim value = kvp.Value
                writer.write(key)
                writer.write(value.Count)
                For Each tve In value
                    writer.write(tve)
                Next
            Next
        End Sub

        ''' <summary>
        ''' A classification's entry is dropped when its last column is removed, so True means no
        ''' column holds any classification.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return _columnClassifications.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' Returns the live internal map, not a copy. Changes made through it skip the counters and
        ''' the notifications.
        ''' </summary>
        Friend Function getColumnClassificationsDictionary() As Dictionary(Of Integer, HashSet(Of Integer))
            Return _columnClassifications
        End Function


        ''' <summary>
        ''' Rebuilds the map from stored data. It keeps only columns that are in scope, so a
        ''' classification with no in-scope columns gets no entry. Each kept pair raises
        ''' IncreaseColumnClassificationCounter, but the batch OnColumnClassificationAdded is not called here.
        ''' Every key must resolve through Cube.Classifications.Item.
        ''' </summary>
        Friend Sub setColumnClassificationsDictionary(valuesDictionary As Dictionary(Of Integer, HashSet(Of Integer)))
            _columnClassifications = New Dictionary(Of Integer, HashSet(Of Integer))(valuesDictionary.Count)
            For Each kvp In valuesDictionary
                Dim classification As ClassificationBase = _parent.ModelView.Cube.Classifications.Item(kvp.Key)
                For Each columnKeyVal In kvp.Value
                    If _parent.InScopeColumns.Contains(columnKeyVal) Then
                        AddClassificationToColumn(classification.Key.Value, columnKeyVal)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Tries every in-scope column. Only the pairs that are new go into the notification. For
        ''' example, with three in-scope columns where one already has the classification, one
        ''' notification lists two columns and the result is True.
        ''' </summary>
        Public Function Add(classification As ClassificationBase) As Boolean
            Dim Collection As ColumnViewCollection
            Dim added As Boolean = False

            Me.ThrowIfDisposed()
            Collection = Nothing

            For Each column As ColumnView In _parent.InScopeColumns
                If AddClassificationToColumn(classification.Key.Value, column.KeyValue) Then
                    ' The collection is created only when the first column is added, so no object
                    ' is allocated when nothing changes.
                    If Collection Is Nothing Then Collection = New ColumnViewCollection
                    Collection.Add(column)
                End If
            Next

            ' When Collection is Nothing, the null-propagating comparison gives Nothing, and If
            ' treats that as False, so no notification is sent.
            If Collection?.Count > 0 Then
                _parent.ModelView.OnColumnClassificationAdded(classification, Collection)
                added = True
            Else
                added = False
            End If
            Return added

        End Function

        ''' <summary>
        ''' A column outside the scope is rejected before the map is touched, so its counter never
        ''' changes. The notification uses the overload that takes a single column.
        ''' </summary>
        Public Function Add(classification As ClassificationBase, column As ColumnView) As Boolean
            Dim returnValue As Boolean

            Me.ThrowIfDisposed()

            ' The scope check runs first, so a rejected column never creates an empty set for the
            ' classification.
            If Not _parent.InScopeColumns.Contains(column.KeyValue) Then
                returnValue = False
            ElseIf Not AddClassificationToColumn(classification.Key.Value, column.KeyValue) Then
                returnValue = False
            Else
                _parent.ModelView.OnColumnClassificationAdded(classification, column)
                returnValue = True
            End If
            Return returnValue

        End Function

        ''' <summary>
        ''' Keeps only the given columns that are in scope and not yet classified. Returns False
        ''' when the list is empty or every column is filtered out by those checks.
        ''' </summary>
        Public Function Add(classification As ClassificationBase, columns As ColumnViewCollection) As Boolean
            Dim Collection As ColumnViewCollection
            Dim added As Boolean

            Me.ThrowIfDisposed()

            Collection = Nothing

            For Each column In columns
                ' AndAlso stops the helper from running for columns outside the scope. The helper
                ' has side effects, because it changes the map and the counter.
                If _parent.InScopeColumns.Contains(column.KeyValue) AndAlso AddClassificationToColumn(classification.Key.Value, column.KeyValue) Then
                    If Collection Is Nothing Then Collection = New ColumnViewCollection
                    Collection.Add(column)
                End If
            Next

            If Collection?.Count > 0 Then
                _parent.ModelView.OnColumnClassificationAdded(classification, Collection)
                added = True
            Else
                added = False
            End If
            Return added

        End Function

        ''' <summary>
        ''' Works like the list overload of Add, but returns the columns that were actually added.
        ''' The result is never Nothing: it is an empty collection when nothing changed, and in that
        ''' case no notification is sent.
        ''' </summary>
        Public Function AddWithResult(classification As ClassificationBase, columns As ColumnViewCollection) As ColumnViewCollection
            Dim Collection As ColumnViewCollection

            Me.ThrowIfDisposed()
            Collection = New ColumnViewCollection

            For Each column As ColumnView In columns
                If _parent.InScopeColumns.Contains(column.KeyValue) AndAlso AddClassificationToColumn(classification.Key.Value, column.KeyValue) Then
                    Collection.Add(column)
                End If
            Next

            If Collection.Count > 0 Then
                _parent.ModelView.OnColumnClassificationAdded(classification, Collection)
            End If

            Return Collection

        End Function

        ''' <summary>
        ''' Creates the column set only when the classification is first used, so a stored set is
        ''' never empty. Each new pair counts once per column (IncreaseColumnClassificationCounter). The
        ''' public Add methods then also send one batch notification. A duplicate pair returns False
        ''' and raises nothing.
        ''' </summary>
        Private Function AddClassificationToColumn(classificationValue As Integer, columnKeyVal As Integer) As Boolean
            Dim added As Boolean
            Dim relatedColumns As HashSet(Of Integer)

            relatedColumns = Nothing
            added = False
            If Not _columnClassifications.TryGetValue(classificationValue, relatedColumns) Then
                relatedColumns = New HashSet(Of Integer)
                _columnClassifications.Add(classificationValue, relatedColumns)
            End If
            If relatedColumns.Add(columnKeyVal) Then
                _parent.ModelView.IncreaseColumnClassificationCounter(classificationValue)
                added = True
            End If

            Return added

        End Function

        ''' <summary>
        ''' Removal does not check scope, so a pair that was stored earlier can be removed even if
        ''' its column has since left the scope. Pairs that do not exist are skipped silently.
        ''' </summary>
        Public Function Remove(classification As ClassificationBase, columns As ColumnViewCollection) As Boolean
            Dim Collection As ColumnViewCollection
            Dim removed As Boolean

            Me.ThrowIfDisposed()

            Collection = Nothing

            For Each column In columns
                If RemoveClassificationFromColumn(classification, column) Then
                    If Collection Is Nothing Then Collection = New ColumnViewCollection
                    Collection.Add(column)
                End If
            Next

            If Collection?.Count > 0 Then
                _parent.ModelView.OnColumnClassificationRemoved(classification, Collection)
                removed = True
            Else
                removed = False
            End If
            Return removed

        End Function

        ''' <summary>
        ''' Wraps the single column in a new collection, so listeners get the same collection-based
        ''' notification as the batch remove.
        ''' </summary>
        Public Function Remove(classification As ClassificationBase, column As ColumnView) As Boolean
            Dim returnValue As Boolean

            Me.ThrowIfDisposed()

            If RemoveClassificationFromColumn(classification, column) Then
                _parent.ModelView.OnColumnClassificationRemoved(classification, New ColumnViewCollection(column))
                returnValue = True
            Else
                returnValue = False
            End If
            Return returnValue

        End Function

        ''' <summary>
        ''' Returns only the columns that really lost the classification. The notification is sent
        ''' once, and only if that list is not empty.
        ''' </summary>
        Public Function RemoveWithResult(classification As ClassificationBase, columns As ColumnViewCollection) As ColumnViewCollection
            Dim Collection As ColumnViewCollection

            Collection = Nothing
            Collection = New ColumnViewCollection
            Me.ThrowIfDisposed()

            For Each column In columns
                If RemoveClassificationFromColumn(classification, column) Then
                    Collection.Add(column)
                End If
            Next

            If Collection.Count > 0 Then
                _parent.ModelView.OnColumnClassificationRemoved(classification, Collection)
            End If
            Return Collection


        End Function

        ''' <summary>
        ''' The counter is lowered only when the pair existed, so repeated removals cannot push it
        ''' below what was added. When the set becomes empty the key is deleted, which keeps the
        ''' rule that a stored set is never empty. This method sends no notification, so Friend
        ''' callers must raise one themselves if they need it.
        ''' </summary>
        Friend Function RemoveClassificationFromColumn(classification As ClassificationBase, column As ColumnView) As Boolean
            Dim klasificiraniStolpci As HashSet(Of Integer)
            Dim removed As Boolean

            klasificiraniStolpci = Nothing
            removed = False

            If _columnClassifications.TryGetValue(classification.Key.Value, klasificiraniStolpci) Then
                If klasificiraniStolpci.Remove(column.KeyValue) Then
                    _parent.ModelView.DecreaseColumnClassificationCounter(classification.Key.Value)
                    ' Deleting the empty set keeps IsEmpty and ToStream from seeing
                    ' classifications that have no columns.
                    If klasificiraniStolpci.Count = 0 Then
                        _columnClassifications.Remove(classification.Key.Value)
                    End If
                    removed = True
                Else
                    removed = False
                End If
            Else
                removed = False
            End If
            Return removed

        End Function

        ''' <summary>
        ''' Takes a snapshot of the column's classifications first. Each Remove can delete
        ''' dictionary keys, and the snapshot is a separate list, so the loop is not enumerating the
        ''' map that it changes. Each classification sends its own single-column notification. The
        ''' return value is the number of classifications the column had.
        ''' </summary>
        Public Function ClearColumnClassifications(item As ColumnView) As Integer
            Dim removeTheseClassifications As ReadOnlyCollection(Of ClassificationBase)

            removeTheseClassifications = Me.ColumnClassifications(item)
            For Each classificationBase As ClassificationBase In removeTheseClassifications
                Me.Remove(classificationBase, item)
            Next
            Return removeTheseClassifications.Count

        End Function

        ''' <summary>
        ''' Looks only at the stored pair. Unlike ClassifiedColumns, it does not care whether the
        ''' column is currently filtered in.
        ''' </summary>
        Public Function HasClassification(classification As ClassificationBase, column As ColumnView) As Boolean
            Dim relatedColumns As HashSet(Of Integer)

            relatedColumns = Nothing
            Me.ThrowIfDisposed()
            If _columnClassifications.TryGetValue(classification.Key.Value, relatedColumns) Then
                Return relatedColumns.Contains(column.KeyValue)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns True as soon as one stored column is found among the parent's filtered-in
        ''' columns. For example, with stored columns {3, 7} where only 7 is filtered in, it returns
        ''' True when it reaches 7. If neither is filtered in, it returns False even though pairs
        ''' exist.
        ''' </summary>
        Public Function HasClassifiedColumns(classification As ClassificationBase) As Boolean
            Dim columnKeyValues As HashSet(Of Integer)
            Dim tmpColumnView As ColumnView

            columnKeyValues = Nothing
            Me.ThrowIfDisposed()
            If _columnClassifications.TryGetValue(classification.Key.Value, columnKeyValues) Then
                For Each columnKeyVal As Integer In columnKeyValues

                    ' A Nothing result means the column is stored but is not currently filtered
                    ' in, so the loop moves on to the next stored column.
                    tmpColumnView = _parent.FilteredInColumns.GetColumn(columnKeyVal)

                    If tmpColumnView IsNot Nothing Then
                        Return True
                    End If

                Next
                Return False
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Enumerates all <see cref="ColumnView"/> objects in a 
        ''' <see cref="ColumnViewCollection"/>, which have a specific
        ''' <see cref="ClassificationBase"/>.
        ''' </summary>
        ''' <param name="classification">The <see cref="ClassificationBase"/>
        ''' to search for an return the classified <see cref="ColumnView"/>
        ''' objects for.</param>
        ''' <returns>Returns a <see cref="ColumnViewCollection"/> with the
        ''' base classified all of the <see cref="ColumnView"/> objects
        ''' classified with the given <see cref="ClassificationBase"/>.</returns>
        Public Function ClassifiedColumns(
            classification As ClassificationBase) As ColumnViewCollection

            Dim returnValue As ColumnViewCollection
            Dim columnKeyValues As HashSet(Of Integer)
            Dim columnKeyValue As Integer
            Dim column As ColumnView

            Me.ThrowIfDisposed()

            columnKeyValues = Nothing
            returnValue = New ColumnViewCollection

            ' An unknown classification leaves the result empty instead of throwing. Stored
            ' columns that are not filtered in are left out.
            If _columnClassifications.TryGetValue(
                    classification.Key.Value, columnKeyValues) Then
                For Each columnKeyValue In columnKeyValues
                    column = _parent.FilteredInColumns.GetColumn(columnKeyValue)
                    If column IsNot Nothing Then
                        returnValue.Add(column)
                    End If
                Next
            End If
            Return returnValue

        End Function

        ''' <summary>
        ''' Scans every classification entry, because the map is keyed by classification and not by
        ''' column. The cost grows with the number of classifications in use.
        ''' </summary>
        Public Function ColumnClassifications(
            item As ColumnView) As ReadOnlyCollection(Of ClassificationBase)

            Dim classifications As List(Of ClassificationBase)
            Dim currentKVP As KeyValuePair(Of Integer, HashSet(Of Integer))
            Dim classification As ClassificationBase
            Dim columnKeyValue As Integer

            Me.ThrowIfDisposed()

            classifications = New List(Of ClassificationBase)
            columnKeyValue = item.KeyValue
            For Each currentKVP In _columnClassifications
                If currentKVP.Value.Contains(columnKeyValue) Then
                    ' Resolves each key through the cube's Classifications.Item, so every stored
                    ' key has to exist there.
                    classification = _parent.ModelTable.Cube.
                        Classifications.Item(currentKVP.Key)
                    classifications.Add(classification)
                End If
            Next

            ' The read-only wrapper stops callers from changing the list. It is a fresh list on
            ' each call, so later changes to the map do not affect it.
            Return classifications.AsReadOnly

        End Function

#End Region

#Region "IDisposable Interface"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property


        ''' <summary>
        ''' Running it a second time does nothing. It clears the map and drops the parent reference,
        ''' and after that ThrowIfDisposed blocks the methods that call it.
        ''' </summary>
        Friend Sub Dispose()
            If Not Me.IsDisposed Then
                _disposed = True
                _columnClassifications.Clear()
                _columnClassifications = Nothing
                _parent = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Uses the runtime type's full name as the object name reported in the exception.
        ''' </summary>
        Private Sub ThrowIfDisposed()
            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

#End Region

    End Class

End Namespace
