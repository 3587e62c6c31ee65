Imports Belritro.Simplebim.Developer.Core

Namespace DataModelView

    ''' <summary>
    ''' Payload class of all row view classifications of a given table view.
    ''' </summary>
    ''' <remarks>
    ''' Design goals of this class:
    ''' <list type="bullet">
    ''' <item><description>fast search for the row classifications of a given row (ideally O(1)).</description></item>
    ''' <item><description>relatively fast search for the classified rows of a given classification (at most O(n))</description></item>
    ''' <item><description>delegation of the InScopeRows property of this table view if a classification path is assigned to a filter</description></item>
    ''' </list>
    ''' </remarks>
    Public NotInheritable Class RowViewClassificationCollection

#Region "Initialization"

        ''' <summary>
        ''' The <see cref="DataModelView.TableView"/> this object belongs to.
        ''' </summary>
        Private _table As TableView

        ''' <summary>
        ''' The classification data of the underlying row views.
        ''' </summary>
        Private _classificationData As Dictionary(Of Integer, HashSet(Of Integer))

        ''' <summary>
        ''' Indicates whether this object has been disposed.
        ''' </summary>
        Private _disposed As Boolean

        ''' <summary>
        ''' The collection starts empty and is tied to the one table for its lifetime.
        ''' </summary>
        Friend Sub New(table As TableView)
            _table = table
            _classificationData = New Dictionary(Of Integer, HashSet(Of Integer))()
        End Sub

        ''' <summary>
        ''' This returns the live dictionary, not a copy, so changes made by the caller change this
        ''' object's state directly.
        ''' </summary>
        Friend Function GetClassificationKeyValueRowKeyValueCollection() As Dictionary(Of Integer, HashSet(Of Integer))
            Return _classificationData
        End Function

        Friend Sub SetClassificationKeyValueRowKeyValueCollection(cKV_rKVC As Dictionary(Of Integer, HashSet(Of Integer)))
            ' The given dictionary is not kept; each entry is re-added through HandleAdd, so only
            ' rows still found in InScopeRows are kept, and the model view counter is raised once
            ' for each row added.
            _classificationData = New Dictionary(Of Integer, HashSet(Of Integer))(cKV_rKVC.Count)

            ' Try to get the row views in order to add the given class.
            For Each pair As KeyValuePair(Of Integer, HashSet(Of Integer)) In cKV_rKVC
                Dim cla As Identification.ClassificationBase = _table.ModelView.Cube.Classifications.GetClassification(pair.Key)
                Dim rowViews As HashSet(Of Integer) = pair.Value

                For Each rowKeyValue As Integer In rowViews
                    ' GetRowView gives Nothing for a key that is not in scope, and that row is
                    ' then skipped without error.
                    Dim row As RowView = _table.InScopeRows.GetRowView(rowKeyValue)

                    If row IsNot Nothing Then
                        HandleAdd(cla, row)
                    End If
                Next
            Next

        End Sub

#End Region

        ''' <summary>
        ''' Gets a value indicating whether the collection is empty.
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' This counts classifications that have a row set, not rows.
                Return (_classificationData.Count = 0)
            End Get
        End Property

#Region "RowClassification Modification (add, remove)"

#Region "Add"

        ''' <summary>
        ''' Adds the given class for all row views of this table view.
        ''' </summary>
        ''' <param name="classification">The classification to add.</param>
        ''' <returns>false if all views already have the given class, true if at least one row view was extended by the class.</returns>
        Public Function Add(classification As Identification.ClassificationBase) As Boolean
            ' All rows currently in scope of this table are passed.
            Return Add(classification, _table.InScopeRows)
        End Function

        ''' <summary>
        ''' Adds the given classification to the given row.
        ''' </summary>
        ''' <param name="classification">The classification to add.</param>
        ''' <param name="row">The row view to add the class to.</param>
        ''' <returns>false if the row view already had that classification, true otherwise.</returns>
        Public Function Add(classification As Identification.ClassificationBase, row As RowView) As Boolean
            ' The row must belong to this table by key value. Otherwise an ArgumentException names
            ' both tables.
            If (row.TableKeyValue <> _table.KeyValue) Then Throw New ArgumentException(String.Format(Resources.ErrorMessage_TableDoesNotMatchRowView, _table.Name, row.Table.Name))
            ' The single row is wrapped so that the collection overload does the work and the
            ' notification.
            Dim container As RowViewCollection = New RowViewCollection(row)
            Return Add(classification, container)
        End Function

        ''' <summary>
        ''' Adds
        ''' <list type="bullet">
        ''' <item><description>the classification as new row classification</description></item>
        ''' <item><description>the row to the collection of rows having the given classification.</description></item>
        ''' </list>
        ''' </summary>
        ''' <returns>true if at least one of the rows did not have the classification before and if the classification 
        ''' really needed to be extended by the row.</returns>
        Public Function Add(classification As Identification.ClassificationBase, rows As IEnumerable(Of RowView)) As Boolean
            ' The model view is told of the request before any row changes, with all given rows,
            ' including rows that already have the classification.
            _table.ModelView.AddRowViewClassificationRequested(classification, rows)

            Dim clone As RowViewCollection = New RowViewCollection()

            For Each row As RowView In rows
                ' A row of another table is sent to its own table's collection, so one call can
                ' classify rows of several tables. Tables are matched by key value here.
                If (row.TableKeyValue = _table.KeyValue) Then
                    If HandleAdd(classification, row) Then clone.Add(row)
                Else
                    If row.Table.RowClassifications.HandleAdd(classification, row) Then clone.Add(row)
                End If
            Next

            ' ModelView.HandleAdd runs once, with only the newly classified rows, and does not run
            ' when nothing changed. Example: adding to 3 rows of which 2 already had the class
            ' passes 1 row and returns True.
            If (clone.Count > 0) Then
                _table.ModelView.HandleAdd(classification, clone)

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' This keeps the map of classification key to the set of row key values. A set is created
        ''' on first use. The row's table is not checked here, and ModelView.HandleAdd is not
        ''' called.
        ''' </summary>
        Friend Function HandleAdd(classification As Identification.ClassificationBase, row As RowView) As Boolean
            Dim rowKeyValuesWithClassification As HashSet(Of Integer) = Nothing
            If Not _classificationData.TryGetValue(classification.KeyValue, rowKeyValuesWithClassification) Then
                rowKeyValuesWithClassification = New HashSet(Of Integer)()
                _classificationData.Add(classification.KeyValue, rowKeyValuesWithClassification)
            End If

            ' HashSet.Add returns False for a row that is already present, so the counter rises
            ' only once per row and classification pair.
            If (rowKeyValuesWithClassification.Add(row.KeyValue)) Then
                ' The ModelView of this object gets notified in order to update the class view counter dictionary
                _table.ModelView.HandleAdditionToRowClassificationDictionary(classification.KeyValue)
            Else
                Return False
            End If

            Return True
        End Function

#End Region

#Region "Remove"

        ''' <summary>
        ''' Removes the given classification class for all rows of this table view.
        ''' </summary>
        ''' <param name="classification">The classification class to remove from all row views of this table view.</param>
        ''' <returns>True if at least one row view had the given class, false otherwise.</returns>
        Public Function Remove(classification As Identification.ClassificationBase) As Boolean
            Return Remove(classification, False)
        End Function

        Public Function Remove(classification As Identification.ClassificationBase, removeChildClassifications As Boolean) As Boolean
            ' All in-scope rows of this table are passed for removal.
            Dim rowViews As RowViewCollection = New RowViewCollection(_table.InScopeRows)
            Return Remove(classification, rowViews, removeChildClassifications)
        End Function

        ''' <summary>
        ''' Removes the given classification class from the given row.
        ''' </summary>
        ''' <param name="classification">The classification to remove from the given row.</param>
        ''' <param name="row">The row to remove the class from.</param>
        ''' <returns>True if the class got removed, false if the row did not have the class.</returns>
        Public Function Remove(classification As Identification.ClassificationBase, row As RowView) As Boolean
            Return Remove(classification, row, False)
        End Function

        Public Function Remove(classification As Identification.ClassificationBase, row As RowView, removeChildClassifications As Boolean) As Boolean
            ' The single row is wrapped so that the collection overload handles it, with or
            ' without children.
            Dim container As RowViewCollection = New RowViewCollection() From {row}
            Return Remove(classification, container, removeChildClassifications)
        End Function

        Public Function Remove(classification As Identification.ClassificationBase, rows As IEnumerable(Of RowView)) As Boolean
            Return Remove(classification, rows, False)
        End Function

        ''' <summary>
        ''' Removal goes through the model view, which returns the rows the classification was taken
        ''' from. A non-empty list counts as success.
        ''' </summary>
        Public Function Remove(classification As Identification.ClassificationBase, rows As IEnumerable(Of RowView), removeChildClassifications As Boolean) As Boolean
            If removeChildClassifications Then
                ' The list holds the class first, then its descendants depth-first. Example: A
                ' with children B and C, where B has child D, gives A, B, D, C.
                Dim classes As List(Of Identification.ClassificationBase) = New List(Of Identification.ClassificationBase)()
                classes.Add(classification)
                ListChildClassificationsRecursively(classification, classes)

                Dim overallResult As Boolean = False

                For Each curClass As Identification.ClassificationBase In classes

                    Dim result As List(Of RowView) = _table.ModelView.HandleRemove(curClass, rows)
                    ' The loop does not stop at the first success, so every class in the list is
                    ' processed.
                    If result.Count > 0 Then overallResult = True
                Next

                Return overallResult
            Else
                Return _table.ModelView.HandleRemove(classification, rows).Count > 0
            End If
        End Function

        ''' <summary>
        ''' Lists the child classifications of a given classification, recursively.
        ''' </summary>
        ''' <param name="classification">The classification to search child classifications for. May have no children.</param>
        ''' <param name="list">The list to add child classifications to, including their children and so on.</param>
        Private Sub ListChildClassificationsRecursively(classification As Identification.ClassificationBase, list As List(Of Identification.ClassificationBase))
            ' The recursion ends at classes without children. The hierarchy must be free of
            ' cycles, or it never ends.
            If classification.HasChildren Then
                For Each child As Identification.ClassificationBase In classification.Children
                    list.Add(child)
                    ListChildClassificationsRecursively(child, list)
                Next
            End If
        End Sub

        Friend Function HandleRemove(classification As Identification.ClassificationBase, row As RowView) As Boolean
            ' The table is compared by reference here, whereas Add compares key values.
            If row.Table IsNot _table Then
                Throw New ArgumentException(String.Format(Resources.ErrorMessage_TableDoesNotContainRowView, _table.Name, row.Table.Name))
            End If

            Dim rowKeyValuesWithClassification As HashSet(Of Integer) = Nothing
            If Not _classificationData.TryGetValue(classification.KeyValue, rowKeyValuesWithClassification) Then
                Return False
            End If

            ' The counter is lowered only when the row was really present, which keeps it in step
            ' with HandleAdd.
            If (rowKeyValuesWithClassification.Remove(row.KeyValue)) Then
                ' Tell the ModelView to decrement the RowView count for the removed classification 
                _table.ModelView.HandleRemovalFromRowClassificationDictionary(classification.KeyValue)

                ' Dropping the emptied set keeps IsEmpty and HasClassifiedInScopeRows, which only
                ' test for the key, from reporting a class that has no rows.
                If (rowKeyValuesWithClassification.Count = 0) Then _classificationData.Remove(classification.KeyValue)
            Else
                Return False
            End If

            Return True
        End Function

        Friend Sub HandleRemove(row As RowView)

            ' The row's key is taken out of every classification's set. HashSet.Remove ignores
            ' sets that do not hold it.
            Dim emptiedKeys As List(Of Integer) = New List(Of Integer)()
            For Each pair As KeyValuePair(Of Integer, HashSet(Of Integer)) In _classificationData
                If pair.Value.Remove(row.KeyValue) Then
                    _table.ModelView.HandleRemovalFromRowClassificationDictionary(pair.Key)
                    If (pair.Value.Count = 0) Then emptiedKeys.Add(pair.Key)
                End If
            Next
            For Each emptiedKey As Integer In emptiedKeys
                _classificationData.Remove(emptiedKey)
            Next

        End Sub

#End Region

#End Region

#Region "Row Classification Query (get)"

        ''' <summary>
        ''' Indicates whether the given row has the given classification.
        ''' </summary>
        ''' <param name="classification">The classification to test for.</param>
        ''' <param name="row">The row to test this classification for.</param>
        ''' <returns>True if the given row has this class, false otherwise.</returns>
        Public Function HasClassification(classification As Identification.ClassificationBase, row As RowView) As Boolean
            Return HandleHasClassification(classification.KeyValue, row)
        End Function

        Public Function HasClassification(key As Identification.ClassificationKey, row As RowView) As Boolean
            Return HandleHasClassification(key.Value, row)
        End Function

        Private Function HandleHasClassification(classificationKeyValue As Integer, row As RowView) As Boolean
            Dim rowKeyValues As HashSet(Of Integer) = Nothing
            If _classificationData.TryGetValue(classificationKeyValue, rowKeyValues) Then
                Return rowKeyValues.Contains(row.KeyValue)
            End If
            Return False
        End Function

        Public Function HasClassification(classification As Identification.ClassificationBase,
                                          includeChildClassifications As Boolean,
                                          row As RowView) As Boolean

            ' The search goes depth-first and stops at the first class that matches.
            If HasClassification(classification, row) Then
                Return True
            ElseIf includeChildClassifications And classification.HasChildren Then
                For Each child As Identification.ClassificationBase In classification.Children
                    If HasClassification(child, True, row) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Indicates whether there are row views classified by the given class.
        ''' </summary>
        ''' <param name="classification">The classification to test for in the row views of this table view.</param>
        ''' <returns>True if at least one row view of this table view has the given class, false otherwise.</returns>
        Public Function HasClassifiedRows(classification As Identification.ClassificationBase) As Boolean

            ' Only rows present in FilteredInRows count, so a class whose rows are all filtered
            ' out gives False. In the worst case every row of the class is looked up.
            Dim rowsHavingThisClassification As HashSet(Of Integer) = Nothing
            If Not _classificationData.TryGetValue(classification.KeyValue, rowsHavingThisClassification) Then
                Return False
            End If
            For Each rowKeyValue As Integer In rowsHavingThisClassification
                ' This stops at the first row that passes the filter.
                If _table.FilteredInRows.GetRowView(rowKeyValue) IsNot Nothing Then
                    Return True
                End If

            Next
            Return False
        End Function

        ''' <summary>
        ''' Indicates whether there are any row views having the given class
        ''' as assigned row view classification. Child classifications will
        ''' be included if wanted.
        ''' </summary>
        ''' <param name="classification">The classification to test for in the row views of this table view.</param>
        ''' <param name="includeChildClassifications">True to also check the child classifications of the given classification.</param>
        ''' <returns>True if at least one row view included the given classification.</returns>
        Public Function HasClassifiedRows(classification As Identification.ClassificationBase,
                                          includeChildClassifications As Boolean) As Boolean
            ' The same filter rule applies to every child checked, as each goes through the
            ' single-class overload.
            If HasClassifiedRows(classification) Then
                Return True
            ElseIf includeChildClassifications And classification.HasChildren Then
                For Each child As Identification.ClassificationBase In classification.Children
                    If HasClassifiedRows(child, True) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns a <see cref="RowViewCollection">row view collection</see> 
        ''' containing all classified rows of this table view.
        ''' </summary>
        ''' <param name="classification">The classification to search the rows for.</param>
        ''' <returns>A collection of row views that are classified using the given classification.</returns>
        Public Function ClassifiedRows(classification As Identification.ClassificationBase) As RowViewCollection

            ' The result is an empty collection when the class has no classified rows.
            Dim result As RowViewCollection = New RowViewCollection()

            Dim classifiedRowKeyValues As HashSet(Of Integer) = Nothing
            If (_classificationData.TryGetValue(classification.KeyValue, classifiedRowKeyValues)) Then

                Dim curRow As RowView
                For Each rowKeyValue As Integer In classifiedRowKeyValues
                    ' Classified rows that are filtered out are left out of the result.
                    curRow = _table.FilteredInRows.GetRowView(rowKeyValue)
                    If (curRow IsNot Nothing) Then result.Add(curRow)
                Next
            End If

            Return result
        End Function

        Public Function ClassifiedRows(classification As Identification.ClassificationBase,
                                       includeChildClassifications As Boolean) As RowViewCollection
            If includeChildClassifications AndAlso classification.HasChildren Then
                ' The result of each child subtree is merged into the parent's own result, so rows
                ' of the whole subtree are gathered.
                Dim baseResult As RowViewCollection = ClassifiedRows(classification)
                For Each child As Identification.ClassificationBase In classification.Children
                    baseResult.Merge(ClassifiedRows(child, True))
                Next
                Return baseResult
            End If
            Return ClassifiedRows(classification)
        End Function

        Public Function HasClassifiedInScopeRows(classification As Identification.ClassificationBase) As Boolean
            ' The key alone gives the answer, without looking up any row in InScopeRows.
            Return _classificationData.ContainsKey(classification.KeyValue)
        End Function

        Public Function HasClassifiedInScopeRows(classification As Identification.ClassificationBase,
                                                 includeChildClassifications As Boolean) As Boolean
            If HasClassifiedInScopeRows(classification) Then
                Return True
            ElseIf includeChildClassifications And classification.HasChildren Then
                For Each child As Identification.ClassificationBase In classification.Children
                    If HasClassifiedInScopeRows(child, True) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        Public Function ClassifiedInScopeRows(classification As Identification.ClassificationBase) As RowViewCollection
            Dim result As RowViewCollection = New RowViewCollection()

            Dim classifiedRowKeyValues As HashSet(Of Integer) = Nothing
            If (_classificationData.TryGetValue(classification.KeyValue, classifiedRowKeyValues)) Then

                Dim curRow As RowView
                For Each rowKeyValue As Integer In classifiedRowKeyValues
                    ' Keys of rows that are no longer in scope are skipped.
                    curRow = _table.InScopeRows.GetRowView(rowKeyValue)
                    If (curRow IsNot Nothing) Then result.Add(curRow)
                Next
            End If

            Return result
        End Function

        Public Function ClassifiedInScopeRows(classification As Identification.ClassificationBase,
                                              includeChildClassifications As Boolean) As RowViewCollection
            If includeChildClassifications AndAlso classification.HasChildren Then
                Dim baseResult As RowViewCollection = ClassifiedInScopeRows(classification)
                For Each child As Identification.ClassificationBase In classification.Children
                    baseResult.Merge(ClassifiedInScopeRows(child, True))
                Next
                Return baseResult
            End If
            Return ClassifiedInScopeRows(classification)
        End Function

        ''' <summary>
        ''' Gets all <see cref="Identification.ClassificationBase">classifications</see> assigned to 
        ''' the given <see cref="DataModelView.RowView">row view </see> of this table view.
        ''' </summary>
        ''' <param name="item">The <see cref="DataModelView.RowView"></see> to get all assigned classifications for.</param>
        ''' <param name="parentClassification">Only classifications that are child of the given classification will be returned.</param>
        ''' <returns>All classifications assigned to the given row view.</returns>
        Public Function GetActualRowClassifications(item As RowView, parentClassification As Identification.ClassificationBase) As Identification.ClassificationReadOnlyCollection
            Dim result As Identification.ClassificationCollection = New Identification.ClassificationCollection()
            ' Only parentClassification and its descendants are visited, including the parent
            ' itself, so the cost follows the subtree size. parentClassification must not be
            ' Nothing, because its KeyValue is read.
            GetActualRowClassificationsHelper(item.KeyValue, parentClassification, result)
            Return New Identification.ClassificationReadOnlyCollection(result)
        End Function

        Private Sub GetActualRowClassificationsHelper(rowKeyValue As Integer, scope As Identification.ClassificationBase, result As Identification.ClassificationCollection)
            Dim matchingRows As HashSet(Of Integer) = Nothing
            If _classificationData.TryGetValue(scope.KeyValue, matchingRows) Then
                ' the scope class does have classified rows, so check if the given row is in the hash set...
                If matchingRows.Contains(rowKeyValue) Then
                    ' the given row is classified by the scope class!
                    result.Add(scope)
                End If
            End If

            ' gather the child subclasses as well...
            If scope.HasChildren Then
                For Each child As Identification.ClassificationBase In scope.Children
                    GetActualRowClassificationsHelper(rowKeyValue, child, result)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Obtains a list containing all row classifications that are assigned to the given <see cref="DataModelView.RowView"/>.
        ''' </summary>
        ''' <param name="item">The row view to obtain all assigned row classifications for.</param>
        ''' <returns>A read only collection containing all row view classifications that are assigned to the given row view.</returns>
        Public Function GetRowClassifications(item As RowView) As Identification.ClassificationReadOnlyCollection
            Dim result As Identification.ClassificationCollection = New Identification.ClassificationCollection()
            ' Every classification entry is scanned, so the cost grows with the number of
            ' classifications held, not with the row's own classes.
            For Each pair As KeyValuePair(Of Integer, HashSet(Of Integer)) In _classificationData
                If pair.Value.Contains(item.KeyValue) Then
                    ' Each key is resolved through the cube's classifications to return the
                    ' classification objects.
                    result.Add(_table.ModelView.Cube.Classifications.GetClassification(pair.Key))
                End If
            Next
            Return result.AsReadOnly()
        End Function

        ''' <summary>
        ''' Obtains a list containing all row classifications (found beneath the given parent classification) 
        ''' that are assigned to the given <see cref="DataModelView.RowView"/>.
        ''' </summary>
        ''' <param name="item">The row view to obtain all assigned row classifications for.</param>
        ''' <param name="parent">A parent classification.</param>
        ''' <returns>A collection of row view classifications that are assigned to the given row view</returns>
        Public Function GetRowClassifications(item As RowView,
                                              parent As Identification.ClassificationBase) As Identification.ClassificationReadOnlyCollection
            ' Nothing means no restriction, and all classifications of the row are returned.
            If (parent Is Nothing) Then
                Return GetRowClassifications(item)
            Else
                Dim result As Identification.ClassificationCollection = New Identification.ClassificationCollection()
                For Each cla As Identification.ClassificationBase In GetRowClassifications(item)
                    ' The parent itself is kept as well as the classes for which IsChildOf returns
                    ' True.
                    If (cla Is parent OrElse cla.IsChildOf(parent)) Then result.Add(cla)
                Next
                Return result.AsReadOnly()
            End If
        End Function

#End Region

#Region "Disposal"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property
        ''' <summary>
        ''' Disposes access to the row view classification data.
        ''' </summary>
        ''' <remarks>This class should be disposed as part of the dispose process of the <see cref="DataModelView.TableView"/> it belongs to.</remarks>
        Friend Sub Dispose()
            ' A second call does nothing. After disposal _table and _classificationData are
            ' Nothing, so other members throw a NullReferenceException.
            If (IsDisposed = False) Then
                _disposed = True

                _table = Nothing
                ' Clearing before dropping the reference also empties the dictionary for anyone
                ' holding the reference returned by
                ' GetClassificationKeyValueRowKeyValueCollection.
                _classificationData.Clear()
                _classificationData = Nothing
            End If
        End Sub

#End Region

#Region "Load and Save (file data)"

        Friend Sub FileSave(writer As Serialization.StreamSectionWriter)
            ' The layout is the class count, then for each class its key, its row count and the
            ' row keys. Entries come in dictionary enumeration order, not sorted. Example: class 7
            ' with rows 1 and 4, and class 9 with row 2, gives 2, 7, 2, 1, 4, 9, 1, 2.
            writer.Write(_classificationData.Count)
            For Each pair As KeyValuePair(Of Integer, HashSet(Of Integer)) In _classificationData
                Dim classKeyValue As Integer = pair.Key
                Dim rowKeyValues As HashSet(Of Integer) = pair.Value
                writer.Write(classKeyValue)
                writer.Write(rowKeyValues.Count)
                For Each hashSetValue As Integer In rowKeyValues
                    writer.Write(hashSetValue)
                Next
            Next
        End Sub

#End Region

    End Class
End Namespace
