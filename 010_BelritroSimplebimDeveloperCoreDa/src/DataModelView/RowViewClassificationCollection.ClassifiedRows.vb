Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModelView
    ''' <summary>
    ''' Manages specific classifications applied to TableView class.
    ''' </summary>
    ''' <remarks>
    ''' General such classifications override Cube level <see cref="Identification.CubeClassificationCollection"/> values.
    ''' </remarks>
    Public NotInheritable Class RowViewClassificationCollection
        Private pTable As TableView
        ''' <summary>
        ''' Key is the classification Key; value holds the KeyValue of every row carrying that
        ''' classification.
        ''' </summary>
        Private pClassificationDictionary As Dictionary(Of Integer, HashSet(Of Integer))
        Private pDisposed As Boolean

        ''' <summary>
        ''' Starts with no classifications. The table is kept for table checks, row lookups and
        ''' ModelView access.
        ''' </summary>
        Friend Sub New(ByVal table As TableView)
            MyBase.New()
            pClassificationDictionary = New Dictionary(Of Integer, HashSet(Of Integer))
            pTable = table
        End Sub

        ''' <summary>
        ''' Writes DataModelView information to stream
        ''' </summary>
        ''' <param name="writer">Stream</param>
        Friend Sub ToStream(ByVal writer As StreamSectionWriter)
            ' Layout is the classification count, then for each classification its key, its row
            ' count and the row keys. Example: {7: {3, 9}} writes 1, 7, 2, 3, 9. Entry order
            ' follows dictionary enumeration.
            writer.WriteInt32(pClassificationDictionary.Count) 'number of different classifications

            For Each tmpKeyValuePair In pClassificationDictionary
                Dim mITemID As Integer = tmpKeyValuePair.Key
                Dim tmpRowIDs As HashSet(Of Integer) = tmpKeyValuePair.Value

                writer.WriteInt32(mITemID)
                writer.WriteInt32(tmpRowIDs.Count)
                For Each tmpRowID As Integer In tmpRowIDs
                    writer.WriteInt32(tmpRowID)
                Next
            Next
        End Sub

        Friend Function ClassificationDictionary() As Dictionary(Of Integer, HashSet(Of Integer))
            ' Returns the live dictionary, not a copy, so changes made through it go around
            ' addRow, the ModelView counting and all notifications.
            Return pClassificationDictionary
        End Function

        ''' <summary>
        ''' Initializes classification data based on the other <see cref="Dictionary(Of Int32, HashSet(Of Integer))"/> instance.
        ''' </summary>
        ''' <param name="other">Dictionary to copy values from</param>
        Friend Sub Initialize(ByVal other As Dictionary(Of Integer, HashSet(Of Integer)))
            ' Replaces the current data rather than merging into it. The capacity only presizes
            ' the dictionary.
            pClassificationDictionary = New Dictionary(Of Integer, HashSet(Of Integer))(other.Count)

            Dim tClassificationHashTableEntry As KeyValuePair(Of Integer, HashSet(Of Integer))
            Dim tClassification As ClassificationBase
            Dim tRowViewID As Integer
            Dim tRowView As RowView

            For Each tClassificationHashTableEntry In other
                tClassification = pTable.ModelView.Cube.Classifications(tClassificationHashTableEntry.Key)
                For Each tRowViewID In tClassificationHashTableEntry.Value
                    ' Rows no longer in scope come back as Nothing and are skipped, so their
                    ' stored keys are dropped.
                    tRowView = pTable.InScopeRows.Item(tRowViewID)
                    If tRowView IsNot Nothing Then
                        ' Goes through addRow so the ModelView counts are rebuilt. No Add request
                        ' or RowViewClassificationsAdded event is raised here.
                        Me.addRow(tClassification, tRowView)
                    End If
                Next
            Next
        End Sub

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return pClassificationDictionary.Count = 0
            End Get
        End Property

#Region "Add - Insert classification to rows"

        ''' <summary>
        ''' Adds <see cref="ClassificationBase" /> to all <see cref="RowView" /> rows in <see cref="TableView" /> scope.
        ''' </summary>
        Public Function Add(ByVal classification As ClassificationBase) As Boolean
            Dim tInScopeRows As New RowViewCollection(pTable.InScopeRows)
            Return Add(classification, tInScopeRows)
        End Function

        ''' <summary>
        '''     Adds <see cref="ClassificationBase" /> to specific <see cref="RowView">RowView</see>.
        ''' </summary>
        ''' <remarks>
        '''     RowView(s) must be defined on the same table.
        ''' </remarks>
        ''' <exception cref="System.ArgumentException">
        '''     RowView(s) is not defined on the same <see cref="TableView">table</see> as this
        '''     <see cref="RowViewClassificationCollection">RowViewClassificationCollection</see>.
        ''' </exception>
        Public Function Add(ByVal classification As ClassificationBase, ByVal row As RowView) As Boolean
            ' Only this single-row overload rejects rows of another table. The collection overload
            ' routes them to their own table instead.
            If row.Table.KeyValue <> pTable.KeyValue _
                Then Throw New ArgumentException(String.Format(My.Resources.str_RowsNotDefinedOnTheSameTableAsClassificationCollection_3args, pTable.Name, row.Table.Name))

            Dim tRows As New RowViewCollection(row)

            Return Add(classification, tRows)
        End Function

        ''' <summary>
        '''     Adds <see cref="ClassificationBase" /> to specific <see cref="RowView">rows</see>.
        ''' </summary>
        ''' <param name="classification">Classification to add to RowView(s)</param>
        ''' <param name="rows">RowView(s) to which classifications will be added</param>
        ''' <returns>
        '''     <see cref="Boolean">True</see> if classification were added to at least one RowView, false if no RowView -
        '''     classification combination has been added.
        ''' </returns>
        ''' <remarks>
        '''     Rows of other tables are classified in the classification collection of their own table.
        ''' </remarks>
        Public Function Add(ByVal classification As ClassificationBase, ByVal rows As RowViewCollection) As Boolean
            Dim tModifiedRows As RowViewCollection

            ' Checked before the ModelView is told about the request, so a disposed collection
            ' raises nothing.
            SelfTest()

            ' The ModelView gets the request with every requested row before any change is made,
            ' including rows that turn out to be already classified.
            pTable.ModelView.AddRowViewClassificicationRequested(classification, rows)

            tModifiedRows = New RowViewCollection

            For Each tRow As RowView In rows
                If tRow.Table.Key = pTable.Key Then
                    If addRow(classification, tRow) Then
                        tModifiedRows.Add(tRow)
                    End If
                Else
                    ' Rows of another table are stored in that table's own collection, not in this
                    ' one.
                    If tRow.Table.RowClassifications.addRow(classification, tRow) Then
                        tModifiedRows.Add(tRow)
                    End If
                End If
            Next

            If tModifiedRows.Count > 0 Then
                ' Fires only when at least one pair was new, and only with those rows. Repeating
                ' an Add on rows that are already classified returns False and raises no event.
                pTable.ModelView.OnRowClassificationAdded(classification, tModifiedRows)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Add <see cref="ClassificationBase"/> to <see cref="RowView"/>
        ''' </summary>
        ''' <returns>True if the <see cref="RowView"/> has been modified.</returns>
        Friend Function addRow(ByVal classification As Identification.ClassificationBase, ByVal row As RowView) As Boolean
            Dim tItemClassificationDictionary As HashSet(Of Integer) = Nothing

            If pClassificationDictionary.TryGetValue(classification.Key.Value, tItemClassificationDictionary) = False Then
                ' A set is created only when a row is about to be added to it, so addRow never
                ' leaves an empty set behind.
                tItemClassificationDictionary = New HashSet(Of Integer)
                pClassificationDictionary.Add(classification.Key.Value, tItemClassificationDictionary)
            End If

            If tItemClassificationDictionary.Add(row.KeyValue) Then
                ' One IncreaseClassificationCounter call is made per newly stored row-classification pair.
                ' removeClassificationFromRow makes the matching DecreaseClassificationCounter call for
                ' each pair it actually removes.
                pTable.ModelView.IncreaseClassificationCounter(classification.Key.Value)
                Return True
            End If

            Return False

        End Function
#End Region

#Region "RemoveClassifications - Remove classification from rows"

        ''' <summary>
        ''' Removes <see cref="ClassificationBase"/> from all rows in <see cref="TableView"/> scope.
        ''' </summary>
        ''' <remarks>Removes given classification, doesn't remove child classifications.</remarks>
        Public Function Remove(ByVal classification As ClassificationBase) As Boolean
            Return Remove(classification, False)
        End Function

        ''' <summary>
        ''' Removes classification from all rows in <see cref="TableView"/> scope.
        ''' </summary>
        ''' <param name="classification">Classification to remove</param>
        ''' <param name="removeChildClassifications">Removes the given classification and all of its children from the TableView</param>
        ''' <returns>True if any <see cref="RowView"/> has been modified.</returns>
        Public Function Remove(ByVal classification As ClassificationBase, ByVal removeChildClassifications As Boolean) As Boolean
            Dim tInScopeRows As New RowViewCollection(pTable.InScopeRows)
            Return Remove(classification, tInScopeRows, removeChildClassifications)
        End Function

        ''' <summary>
        ''' Removes <see cref="ClassificationBase"/> from a <see cref="RowView"/>
        ''' </summary>
        Public Function Remove(ByVal classification As ClassificationBase, ByVal row As RowView) As Boolean
            Return Remove(classification, row, False)
        End Function

        ''' <summary>
        ''' Removes classification from a <see cref="RowView"/>
        ''' </summary>
        ''' <returns>True if the <see cref="RowView"/> has been modified.</returns>
        Public Function Remove(ByVal classification As ClassificationBase, ByVal row As RowView, ByVal removeChildClassifications As Boolean) As Boolean
            Dim tRowsToRemove As New RowViewCollection
            tRowsToRemove.Add(row)
            Return Remove(classification, tRowsToRemove, removeChildClassifications)
        End Function

        ''' <summary>
        ''' Removes classification from a range of rows
        ''' </summary>
        ''' <returns>True if any <see cref="RowView"/> has been modified.</returns>
        ''' <remarks>Removes given classification, doesn't remove child classifications.</remarks>
        Public Function Remove(ByVal classification As ClassificationBase, ByVal rows As RowViewCollection) As Boolean
            Return Remove(classification, rows, False)
        End Function

        Public Function Remove(ByVal classification As ClassificationBase, ByVal rows As RowViewCollection, ByVal removeChildClassifications As Boolean) As Boolean
            Dim hasBeenModified As Boolean
            Dim tClassificationsToRemove As List(Of ClassificationBase)
            Dim tModifiedRows As RowViewCollection

            SelfTest()

            ' Without children, a single request covers the one classification.
            If removeChildClassifications = False Then
                'remove the classification from all the rows
                tModifiedRows = pTable.ModelView.RemoveRowClassifications_Internal(classification, rows)
                Return tModifiedRows.Count > 0
            Else
                tClassificationsToRemove = New List(Of ClassificationBase)
                'collect the classification with all of its children
                tClassificationsToRemove.Add(classification)
                ' Collects descendants depth first. For A with children B (which has child C) and
                ' D, the list becomes A, B, C, D.
                RecursiveFilling(classification, tClassificationsToRemove)

                hasBeenModified = False
                For Each tClassificationToRemove As ClassificationBase In tClassificationsToRemove
                    ' Each classification is removed in its own request. The method reports True
                    ' if any of them changed a row.
                    tModifiedRows = pTable.ModelView.RemoveRowClassifications_Internal(tClassificationToRemove, rows)
                    If tModifiedRows.Count > 0 Then
                        hasBeenModified = True
                    End If
                Next
            End If
            Return hasBeenModified
        End Function

        ''' <summary>
        ''' Appends descendants only; the caller adds the starting classification itself.
        ''' </summary>
        Private Sub RecursiveFilling(ByVal classification As ClassificationBase, ByVal classificationsToRemove As List(Of ClassificationBase))
            If classification.HasChildren Then
                For Each tChildClassification As Identification.ClassificationBase In classification.Children
                    classificationsToRemove.Add(tChildClassification)
                    RecursiveFilling(tChildClassification, classificationsToRemove)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Removes classification-rows combination from the RowViewClassificationCollection
        ''' </summary>
        ''' <param name="classification">Classification to remove.</param>
        ''' <param name="row">RowView wich will no longer be classified with given <see cref="ClassificationBase" />.</param>
        ''' <returns>True if the <see cref="RowView"/> has been modified.</returns>
        ''' <remarks>Internal function to remove classification without sending a message (can be useful in threaded environment)</remarks>
        Friend Function removeClassificationFromRow(
            ByVal classification As ClassificationBase,
            ByVal row As RowView
            ) As Boolean
            Dim tItemClassificationDictionary As HashSet(Of Integer) = Nothing

            ' Unlike Add, rows of another table are not forwarded; they raise ArgumentException.
            If Not (row.Table = pTable) _
                Then Throw New ArgumentException(String.Format(My.Resources.str_RowsNotDefinedOnTheSameTableAsClassificationCollection_3args, pTable.Name, row.Table.Name))

            ' Returns False without touching ModelView counts when the pair was never stored.
            If Not pClassificationDictionary.TryGetValue(classification.Key.Value, tItemClassificationDictionary) Then Return False
            If tItemClassificationDictionary.Remove(row.KeyValue) = False Then Return False

            pTable.ModelView.DecreaseClassificationCounter(classification.Key.Value)

            'if rowviews are no longer classified with the classificationitem, remove set from dictionary
            If tItemClassificationDictionary.Count = 0 Then
                ' Dropping the emptied set matters because IsEmpty and HasClassifiedInScopeRows
                ' treat any present key as classified.
                pClassificationDictionary.Remove(classification.Key.Value)
            End If

            Return True
        End Function

        Friend Sub RemoveRowAllClassifications(ByVal rowView As RowView)
            ' Only the sets change inside the loop, so enumerating the dictionary is allowed;
            ' removing a key inside this loop would throw InvalidOperationException, so emptied
            ' sets are dropped afterwards. As in removeClassificationFromRow, each removed pair
            ' updates the ModelView count.
            Dim tEmptiedKeys As New List(Of Integer)
            For Each tHashItemItem As KeyValuePair(Of Integer, HashSet(Of Integer)) In pClassificationDictionary
                If tHashItemItem.Value.Remove(rowView.KeyValue) Then
                    pTable.ModelView.DecreaseClassificationCounter(tHashItemItem.Key)
                    If tHashItemItem.Value.Count = 0 Then tEmptiedKeys.Add(tHashItemItem.Key)
                End If
            Next
            For Each tEmptiedKey As Integer In tEmptiedKeys
                pClassificationDictionary.Remove(tEmptiedKey)
            Next
        End Sub

#End Region

#Region "HasClassification - Tests if classification is applied to rows"

        ''' <summary>
        '''     Tests if <paramref name="classification" /> has been applied to given <paramref name="row" />.
        ''' </summary>
        ''' <param name="classification">Classification to test.</param>
        ''' <param name="row">Row to test</param>
        ''' <returns>
        '''     <see cref="Boolean">True</see> if <paramref name="classification" /> is applied to given
        '''     <see cref="RowView">rows</see> and
        '''     <see cref="ClassificationBase">classifications</see>.
        ''' </returns>
        Public Function HasClassification(ByVal classification As ClassificationBase, ByVal row As RowView) As Boolean
            Return HasClassification(classification.Key, row)
        End Function

        ''' <summary>
        '''     Tests if classification has been applied to given <paramref name="row" />.
        ''' </summary>
        ''' <param name="key"> <see cref="ClassificationKey">Key</see> of the classification to test.</param>
        ''' <param name="row">Row to test</param>
        ''' <returns>
        '''     <see cref="Boolean">True</see> if classification is applied to given
        '''     <see cref="RowView">rows</see> and <see cref="ClassificationBase">classifications</see>.
        ''' </returns>
        Public Function HasClassification(ByVal key As ClassificationKey, ByVal row As RowView) As Boolean
            Return HasClassification(key.Value, row)
        End Function

        Private Function HasClassification(ByVal classificationKey As Integer, ByVal row As RowView) As Boolean
            Dim tHashItemItemList As HashSet(Of Integer) = Nothing

            If pClassificationDictionary.TryGetValue(classificationKey, tHashItemItemList) = False _
                Then Return False

            Return tHashItemItemList.Contains(row.KeyValue)
        End Function

        ''' <summary>
        ''' Tests if <see cref="ClassificationBase">classification</see> has been applied the given <see cref="RowView">row</see>
        ''' </summary>
        ''' <param name="classification">Classification to test.</param>
        ''' <param name="includeChildClassifications"><see cref="Boolean">True</see> if child classifications should be included in the test.</param>
        ''' <param name="row">Row to test</param>
        ''' <returns>True if <see cref="ClassificationBase">classification</see> or any of its children has been applied the given <see cref="RowView">row</see></returns>
        Public Function HasClassification(ByVal classification As ClassificationBase, ByVal includeChildClassifications As Boolean, ByVal row As RowView) As Boolean
            SelfTest()

            If HasClassification(classification, row) Then Return True

            'if not child classifications are included in check, return
            If (includeChildClassifications And classification.HasChildren) = False Then Return False

            Dim tChildClassification As ClassificationBase
            Dim tHasgDictionaryItem As Boolean = False
            For Each tChildClassification In classification.Children
                ' The search is depth first and stops at the first descendant that matches.
                If HasClassification(tChildClassification, True, row) Then
                    tHasgDictionaryItem = True
                    Exit For
                End If
            Next

            Return tHasgDictionaryItem
        End Function

#End Region

#Region "HasClassifiedRows - Test if classification has been applied to any row"

#Region "Without includeChildren"
        ''' <summary>
        ''' Tests if rows are classified with given <see cref="ClassificationBase">classification</see>.
        ''' </summary>
        ''' <param name="classification">Classification to test.</param>
        ''' <returns><see cref="Boolean">True</see> if any filtered in <see cref="RowView">row</see> has been classified with given classification.</returns>
        ''' <remarks>Can be used to display symbol when rendering tree.</remarks>
        Public Function HasClassifiedRows(ByVal classification As ClassificationBase) As Boolean
            Dim tHasClassifiedRows As Boolean
            Dim tRow As RowView = Nothing

            Dim tHashItemItemList As HashSet(Of Integer) = Nothing

            SelfTest()

            If Not pClassificationDictionary.TryGetValue(classification.Key.Value, tHashItemItemList) _
                Then Return False

            Dim tHashItemItem As Integer
            For Each tHashItemItem In tHashItemItemList
                ' Only rows that pass the table's current filter count. Keys of filtered-out rows
                ' stay stored but are ignored here.
                tRow = pTable.FilteredInRows.Item(tHashItemItem)
                If tRow IsNot Nothing Then
                    tHasClassifiedRows = True
                    Exit For
                End If
            Next

            Return tHasClassifiedRows
        End Function
#End Region

        ''' <summary>
        ''' Tests if rows are classified with given <see cref="ClassificationBase">classification</see> or any of its children.
        ''' </summary>
        ''' <param name="classification">Classification to test.</param>
        ''' <param name="includeChildClassifications"><see cref="Boolean">True</see> if child classifications should be included in the test.</param>
        ''' <returns><see cref="Boolean">True</see> if any <see cref="RowView">row</see> has been classified with given <see cref="ClassificationBase">classification</see> or any of its children.</returns>
        Public Function HasClassifiedRows(
            ByVal classification As ClassificationBase,
            ByVal includeChildClassifications As Boolean
            ) As Boolean
            Dim tHashItemItemList As HashSet(Of Integer) = Nothing

            SelfTest()

            'test if this classification has the rows actually
            If HasClassifiedRows(classification) Then Return True

            'if we don't want to test the child classifications too, return
            If (includeChildClassifications And classification.HasChildren) = False _
                Then Return False

            'So, testing child classifications must be needed:
            Dim tChildClassification As ClassificationBase
            Dim tHasgDictionaryItem As Boolean = False
            For Each tChildClassification In classification.Children
                If HasClassifiedRows(tChildClassification, True) Then
                    tHasgDictionaryItem = True
                    Exit For
                End If
            Next

            Return tHasgDictionaryItem

        End Function

#End Region

#Region "ClassifiedRows() - Returns rows with classified"

        Public Function ClassifiedRows(ByVal classification As Identification.ClassificationBase) As RowViewCollection
            Dim tRowView As RowView
            Dim tRowCollection As RowViewCollection

            SelfTest()

            tRowCollection = New RowViewCollection

            Dim tHashItemItemList As HashSet(Of Integer) = Nothing

            If pClassificationDictionary.TryGetValue(classification.Key.Value, tHashItemItemList) = False Then Return tRowCollection

            For Each tRowViewKeyValue As Integer In tHashItemItemList
                ' Rows outside FilteredInRows are left out of the result, although their
                ' classification stays stored.
                tRowView = pTable.FilteredInRows.Item(tRowViewKeyValue)
                If tRowView IsNot Nothing Then
                    tRowCollection.Add(tRowView)
                End If
            Next

            Return tRowCollection

        End Function

        Public Function ClassifiedRows(ByVal classification As Identification.ClassificationBase, ByVal includeChildClassifications As Boolean) As RowViewCollection
            SelfTest()

            Dim tRowCollection As RowViewCollection = ClassifiedRows(classification)

            'if we don't want a recursion, return
            If (includeChildClassifications And classification.HasChildren) = False Then Return tRowCollection

            For Each tChildClassification As ClassificationBase In classification.Children
                ' Each child call already includes its own descendants, so the whole subtree is
                ' merged into the parent's result.
                tRowCollection.Merge(ClassifiedRows(tChildClassification, True))
            Next

            Return tRowCollection
        End Function

#End Region

        Public Function HasClassifiedInScopeRows(ByVal classification As Identification.ClassificationBase) As Boolean
            SelfTest()
            ' Only checks that the key is present. No row lookup is made, so rows outside the
            ' current filter count as well.
            Return pClassificationDictionary.ContainsKey(classification.Key.Value)
        End Function

        Public Function HasClassifiedInScopeRows(
            ByVal classification As Identification.ClassificationBase,
            ByVal includeChildClassifications As Boolean
            ) As Boolean
            SelfTest()
            'test if this classification has the rows actually
            If HasClassifiedInScopeRows(classification) Then Return True

            'if we don't want to test the child classifications too, return
            If (includeChildClassifications And classification.HasChildren) = False _
                Then Return False

            Dim tHasgDictionaryItem As Boolean = False

            For Each tChildClassification As ClassificationBase In classification.Children
                If HasClassifiedInScopeRows(tChildClassification, True) Then
                    tHasgDictionaryItem = True
                    Exit For
                End If
            Next

            Return tHasgDictionaryItem

        End Function

        Public Function ClassifiedInScopeRows(ByVal classification As Identification.ClassificationBase) As RowViewCollection
            Dim tRowView As RowView
            Dim tRowCollection As RowViewCollection

            SelfTest()

            tRowCollection = New RowViewCollection

            Dim tHashItemItemList As HashSet(Of Integer) = Nothing

            If pClassificationDictionary.TryGetValue(classification.Key.Value, tHashItemItemList) = False Then Return tRowCollection

            For Each tRowViewKeyValue As Integer In tHashItemItemList
                tRowView = pTable.InScopeRows.Item(tRowViewKeyValue)
                tRowCollection.Add(tRowView)
            Next

            Return tRowCollection

        End Function

        Public Function ClassifiedInScopeRows(ByVal classification As Identification.ClassificationBase, ByVal includeChildClassifications As Boolean) As RowViewCollection
            SelfTest()

            Dim tRowCollection As RowViewCollection = ClassifiedInScopeRows(classification)

            'if we don't want a recursion, return
            If (includeChildClassifications And classification.HasChildren) = False Then Return tRowCollection

            For Each tChildClassification As ClassificationBase In classification.Children
                tRowCollection.Merge(ClassifiedInScopeRows(tChildClassification, True))
            Next

            Return tRowCollection
        End Function

        ''' <summary>
        ''' Gets the given classification and those of its descendants that are associated with the given <see cref="RowView" />.
        ''' </summary>
        ''' <param name="item">The <see cref="RowView" /> to gather classification on.</param>
        ''' <param name="parentClassification">The classification whose hierarchy is searched.</param>
        ''' <returns><see cref="ClassificationReadOnlyCollection">Collection</see> of any associated classification for the given <see cref="RowView" /></returns>
        Public Function GetActualRowClassifications(item As RowView, parentClassification As ClassificationBase) As ClassificationReadOnlyCollection
            Dim results As New ClassificationCollection
            ' The parent itself is included when it is applied, followed by the matching
            ' descendants in depth-first order.
            RecursiveSearch(item.KeyValue, parentClassification, results)
            Return New ClassificationReadOnlyCollection(results)
        End Function


        Private Sub RecursiveSearch(rowViewKey As Integer, classification As ClassificationBase, results As ClassificationCollection)
            Dim lookup As HashSet(Of Integer) = Nothing
            If pClassificationDictionary.TryGetValue(classification.Key.Value, lookup) Then
                If lookup.Contains(rowViewKey) Then
                    results.Add(classification)
                End If
            End If
            If classification.HasChildren Then
                For Each child In classification.Children
                    RecursiveSearch(rowViewKey, child, results)
                Next
            End If
        End Sub

        Public Function GetRowClassifications(ByVal item As RowView) As ClassificationReadOnlyCollection
            Dim tResult As New ClassificationCollection

            ' Scans every stored classification's set, so the cost grows with the number of stored
            ' classifications rather than with the row's own classifications. Result order follows
            ' dictionary enumeration.
            For Each tHashItemItemKeyValue In pClassificationDictionary
                If tHashItemItemKeyValue.Value.Contains(item.KeyValue) Then
                    'the rowview has the classification in the tHashItemKeyValue
                    tResult.Add(pTable.Cube.Classifications.Item(tHashItemItemKeyValue.Key))
                End If
            Next
            Return tResult.AsReadOnly
        End Function

        Public Function GetRowClassifications(ByVal item As RowView, ByVal parent As ClassificationBase) As ClassificationReadOnlyCollection
            Dim tClassificationsOfItem As ClassificationReadOnlyCollection = GetRowClassifications(item)
            Dim tResult As New ClassificationCollection
            For Each tClassification In tClassificationsOfItem
                ' Keeps the parent itself and any classification that IsChildOf reports under it.
                If tClassification = parent OrElse tClassification.IsChildOf(parent) Then
                    tResult.Add(tClassification)
                End If
            Next
            Return tResult.AsReadOnly
        End Function

#Region "IDisposable Support"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return pDisposed
            End Get
        End Property

        ''' <summary>
        ''' Releases the table reference and the classification data.
        ''' </summary>
        ''' <remarks>Calling it several times doesn't affect.</remarks>
        Friend Sub Dispose()
            ' A second call returns here, so Dispose can be called repeatedly.
            If IsDisposed Then Exit Sub
            pTable = Nothing

            ' Clearing before dropping the reference also empties the dictionary for any caller
            ' still holding it from ClassificationDictionary.
            pClassificationDictionary.Clear()
            pClassificationDictionary = Nothing

            pDisposed = True
        End Sub

        Private Sub SelfTest()
            ' Methods that call this fail after Dispose with ObjectDisposedException naming this
            ' type.
            If IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

#End Region

    End Class

End Namespace
