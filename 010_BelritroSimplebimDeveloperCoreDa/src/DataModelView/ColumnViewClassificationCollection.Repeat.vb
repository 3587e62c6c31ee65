Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace DataModelView

    ''' <summary>
    ''' Collection of classifications for ColumnView objects in a TableView, and the classsification-related client-side calculations.
    ''' </summary>
    Public NotInheritable Class ColumnViewClassificationCollection


#Region "Constructors and destructor"
        ''' <summary>
        ''' Creates a new ClassificationCollection object for a TableView
        ''' </summary>
        ''' <param name="parent">TableView object to create column classifications dictionary for.</param>
        Friend Sub New(ByVal parent As TableView)
            MyBase.New()

            m_oParent = parent

            m_dictClassifications = New Dictionary(Of Integer, HashSet(Of Integer))


        End Sub

        ''' <summary>
        ''' Writes the classification count, then for each classification its key, its column count
        ''' and its column keys. For example, classification 7 on columns 2 and 5 writes 1, 7, 2, 2,
        ''' 5. Sets are written in enumeration order. No stored set is empty, so a column count of
        ''' zero is never written.
        ''' </summary>
        Friend Sub _Save(ByVal oWriter As StreamSectionWriter)

            oWriter.WriteInteger(m_dictClassifications.Count)
            For Each pair In m_dictClassifications
                oWriter.WriteInteger(pair.Key)
                oWriter.WriteInteger(pair.Value.Count)
                For Each column In pair.Value
                    oWriter.WriteInteger(column)
                Next
            Next
        End Sub

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return m_dictClassifications.Count = 0
            End Get

        End Property

        ''' Reference to parent TableView
        Private m_oParent As TableView

        ''' Dictionary of classification-column mappings.
        Private m_dictClassifications As Dictionary(Of Integer, HashSet(Of Integer))

        ''' Disposed state of the collection
        Private m_bIsDisposed As Boolean

        ''' Returns the dictionary of column-classifications (mappings of classification keys to collections of column index values)
        Friend Function _DictionaryCopy() As Dictionary(Of Integer, HashSet(Of Integer))
            ' Returns the same instance this collection holds, not a copy. Changes made through it
            ' bypass the cache marking, and _Dispose clears it.
            Return m_dictClassifications
        End Function
        ''' Sets the contents of the dictionary of column-classifications
        Friend Sub _SetDictionary(ByVal other As Dictionary(Of Integer, HashSet(Of Integer)))

            ' Replaces the current mappings outright, so entries absent from other are dropped.
            m_dictClassifications = New Dictionary(Of Integer, HashSet(Of Integer))(other.Count)

            For Each pair As KeyValuePair(Of Integer, HashSet(Of Integer)) In other
                Dim key As Integer = pair.Key
                ' The lookup runs for every key in other, even when none of its columns are kept.
                Dim classification As ClassificationBase = m_oParent.ModelView.Cube.Classifications._GetItem(key)
                For Each val As Integer In pair.Value

                    ' Columns no longer in scope are silently dropped. A classification whose
                    ' columns are all out of scope gets no entry at all.
                    If m_oParent.InScopeColumns.Contains(val) = False Then
                        Continue For
                    End If

                    ' set using the AddToColumn() call to have the table caches marked
                    AddToColumn(classification.Key, val)
                Next
            Next
        End Sub

#End Region

#Region "Classification Management"

        ''' <summary>
        ''' Adds the specified classification to all in-scope ColumnView objects.
        ''' </summary>
        ''' <param name="classification">IClassification to add </param>       
        Public Function Add(ByVal classification As ClassificationBase) As Boolean
            Dim col As ColumnView
            Dim lst As ColumnViewCollection

            Me.CheckDisposed()

            lst = New ColumnViewCollection()
            For Each col In m_oParent.InScopeColumns
                If AddToColumn(classification.Key, col.Key) = True Then
                    lst.Add(col)
                End If
            Next

            ' ModelView is told only about columns that were newly classified. If nothing changed,
            ' it is not called and False is returned.
            If lst.Count > 0 Then
                m_oParent.ModelView.AddClassification(classification, lst)
            Else
                Return False
            End If


            Return True
        End Function

        '''<summary>
        ''' Adds a specified classification to a specified ColumnView
        ''' </summary>
        ''' <param name="column">ColumnView on which to add the classification </param>
        ''' <param name="classification">IClassification to add</param>
        Public Function Add(ByVal classification As ClassificationBase, ByVal column As ColumnView) As Boolean
            Me.CheckDisposed()

            ' Out-of-scope columns are rejected before anything is stored or marked.
            If m_oParent.InScopeColumns.Contains(column.Key) = False Then
                Return False
            End If

            If AddToColumn(classification.Key, column.Key) = False Then
                Return False
            End If

            m_oParent.ModelView.AddClassification(classification, column)

            Return True

        End Function

        '''<summary>
        ''' Adds a specified classification on a specified set of ColumnView
        ''' </summary>
        ''' <param name="columns">Columnview Collection on which to add the classification </param>
        ''' <param name="classification">IClassification to add</param>
        Public Function Add(ByVal classification As ClassificationBase, ByVal columns As ColumnViewCollection) As Boolean
            Dim col As ColumnView
            Dim lst As ColumnViewCollection

            Me.CheckDisposed()

            lst = New ColumnViewCollection()
            For Each col In columns
                ' Out-of-scope columns are skipped. A collection with only such columns returns
                ' False.
                If m_oParent.InScopeColumns.Contains(col.Key) = False Then
                    Continue For
                End If
                If AddToColumn(classification.Key, col.Key) = True _
                    Then
                    lst.Add(col)
                End If
            Next

            If lst.Count > 0 Then
                m_oParent.ModelView.AddClassification(classification, lst)
            Else
                Return False
            End If


            Return True
        End Function


        ''' <summary>
        ''' Adds a specified classification on a specified set of ColumnView
        ''' </summary>
        ''' <param name="columns">Columnview Collection on which to add the classification </param>
        ''' <param name="classification">IClassification to add</param>
        Public Function AddWithResult(ByVal classification As ClassificationBase, ByVal columns As ColumnViewCollection) As ColumnViewCollection
            Dim col As ColumnView
            Dim lst As ColumnViewCollection

            Me.CheckDisposed()

            lst = New ColumnViewCollection()
            For Each col In columns
                If m_oParent.InScopeColumns.Contains(col.Key) = False Then
                    'sice this column is not inscope, result in collection will not incllude it.
                    Continue For
                End If
                If AddToColumn(classification.Key, col.Key) = True _
                    Then
                    lst.Add(col)
                End If
            Next

            ' Unlike Add, the caller gets the newly classified columns back and no Boolean. The
            ' result is empty when nothing changed.
            If lst.Count > 0 Then
                m_oParent.ModelView.AddClassification(classification, lst)
            End If
            Return lst
        End Function

        ''' <summary>
        ''' Worker function to add a classification to column relationship.
        ''' </summary>
        Private Function AddToColumn(ByVal classificationKey As Integer, ByVal columnKey As Integer
                                  ) As Boolean
            Dim columnKeys As HashSet(Of Integer)
            columnKeys = Nothing

            ' A set is created only when a key is about to be added to it. Stored sets are
            ' therefore never empty.
            If m_dictClassifications.TryGetValue(classificationKey, columnKeys) = False Then
                columnKeys = New HashSet(Of Integer)
                m_dictClassifications.Add(classificationKey, columnKeys)
            End If

            If columnKeys.Add(columnKey) Then
                ' Caches are marked only on a real change. Adding an existing pair returns False
                ' and leaves caches untouched.
                Me.m_oParent.ModelView.MarkClassificationCachesModified(classificationKey)
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Removes specified classification, and all its instances, from a specified IColumnView collection.
        ''' </summary>
        ''' <param name="columns">Columnview Collection on which to remove the classification</param>
        ''' <param name="classification">IClassification to remove</param>
        Public Function Remove(ByVal classification As ClassificationBase, ByVal columns As ColumnViewCollection) As Boolean
            Dim col As ColumnView
            Dim lst As ColumnViewCollection

            Me.CheckDisposed()

            lst = New ColumnViewCollection()
            ' Unlike Add, there is no in-scope check: any column key present in the mappings is
            ' removed.
            For Each col In columns
                If Me.RemoveFromColumn(classification, col) = True _
                    Then
                    lst.Add(col)
                End If
            Next

            If lst.Count > 0 Then
                m_oParent.ModelView.RemoveClassification(classification, lst)
            Else
                Return False
            End If
            Return True
        End Function


        Public Function Remove(ByVal classification As ClassificationBase, ByVal column As ColumnView) As Boolean
            Me.CheckDisposed()

            If Me.RemoveFromColumn(classification, column) = True Then
                m_oParent.ModelView.RemoveClassification(classification, column)
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Removes specified classification, and all its instances, from a specified IColumnView collection.
        ''' </summary>
        ''' <param name="columns">Columnview Collection on which to remove the classification</param>
        ''' <param name="classification">IClassification to remove</param>
        Public Function RemoveWithResult(ByVal classification As ClassificationBase, ByVal columns As ColumnViewCollection) As ColumnViewCollection
            Dim col As ColumnView
            Dim lst As ColumnViewCollection

            Me.CheckDisposed()

            lst = New ColumnViewCollection()
            For Each col In columns
                If Me.RemoveFromColumn(classification, col) = True _
                    Then
                    lst.Add(col)
                End If
            Next

            ' Returns only the columns that actually lost the classification.
            If lst.Count > 0 Then
                m_oParent.ModelView.RemoveClassification(classification, lst)
            End If
            Return lst
        End Function


        ''' <summary>
        ''' Worker function to remove a classification to column relationship.
        ''' (does not invalidate table views)
        ''' </summary>
        Friend Function RemoveFromColumn(ByVal classification As ClassificationBase, ByVal column As ColumnView) As Boolean
            Dim columnKeys As HashSet(Of Integer) = Nothing
            If m_dictClassifications.TryGetValue(classification.Key, columnKeys) = False Then
                Return False
            End If

            If columnKeys.Remove(column.Key) = False Then
                Return False
            End If

            ' Caches are marked only after a pair was actually removed.
            m_oParent.ModelView.MarkClassificationCachesModified(classification.Key)

            ' Drops the key once its last column is gone. This keeps the rule that no stored set
            ' is empty, which IsEmpty and _Save rely on.
            If columnKeys.Count = 0 Then
                m_dictClassifications.Remove(classification.Key)
            End If


            Return True
        End Function

        ''' <summary>
        ''' Removes all classifications from a specified IColumnView.
        ''' </summary>
        ''' <param name="item">IColumnView from which to remove all classifications </param>
        ''' <returns>Integer Count of classifications removed.</returns>
        Public Function ClearColumnClassifications(ByVal item As ColumnView) As Integer
            Dim classification As ClassificationBase
            Dim classifications As ChainedReadOnlyCollection(Of ClassificationBase)

            ' Takes a snapshot first, because Remove changes the dictionary and its sets, which
            ' must not happen while they are being enumerated.
            classifications = Me.ColumnClassifications(item)

            For Each classification In classifications
                Me.Remove(classification, item)
            Next

            ' This is the number found in the snapshot. Each of these is present in the mappings,
            ' so each Remove call succeeds.
            Return classifications.Count
        End Function
#End Region

#Region "Classification Reads"

        '''<summary> 
        ''' Checks existence of a IClassification on a ColumnView
        ''' </summary> 
        ''' <param name="column">IColumnView whose classification collection is checked for existence of the IClassifaction</param>
        ''' <param name="classification">IClassification to be checked</param>
        ''' <returns>Boolean asserting the existence(True) or absence(False) of the check </returns>
        Public Function HasClassification(ByVal classification As ClassificationBase, ByVal column As ColumnView) As Boolean
            Dim columnKeys As HashSet(Of Integer)

            columnKeys = Nothing
            Me.CheckDisposed()

            If m_dictClassifications.TryGetValue(classification.Key, columnKeys) = False Then
                Return False
            End If

            ' This checks the stored mapping only and ignores FilteredInColumns, unlike
            ' HasClassifiedColumns and ClassifiedColumns.
            Return columnKeys.Contains(column.Key)
        End Function

        ''' <summary>
        ''' Checks if a specific classification has any columns classified to it.
        ''' </summary>
        ''' <param name="classification">Cassification being queried</param>
        ''' <returns>Boolean value indicating true / false</returns>
        Public Function HasClassifiedColumns(ByVal classification As ClassificationBase) As Boolean

            Dim columnKeys As HashSet(Of Integer)
            Dim columnKey As Integer
            ' Nothing assigned to a Boolean is False, so the result stays False unless a
            ' filtered-in column is found.
            Dim retVal As Boolean = Nothing

            columnKeys = Nothing

            Me.CheckDisposed()

            If m_dictClassifications.TryGetValue(classification.Key, columnKeys) = False Then
                Return False
            End If

            For Each columnKey In columnKeys
                ' A stored column key counts only if the column is currently filtered in. A
                ' classification can therefore have mappings and still return False here.
                Dim column As ColumnView = m_oParent.FilteredInColumns.ItemOrNull(columnKey)
                If Not column Is Nothing Then
                    retVal = True
                    Exit For
                End If
            Next

            Return retVal

        End Function

        '''<summary>
        ''' Returns a ColumnViewCollection of all ColumnView objects on which a specific classification is used.
        ''' </summary>
        ''' <param name="classification">Classification whose columns are being queried</param>
        ''' <returns>Collection of classified ColumnView objects</returns>
        Public Function ClassifiedColumns(ByVal classification As ClassificationBase) As ColumnViewCollection

            Dim columnKeys As HashSet(Of Integer)
            Dim columnKey As Integer
            Dim lstColumns As ColumnViewCollection
            Dim col As ColumnView

            columnKeys = Nothing

            Me.CheckDisposed()

            lstColumns = New ColumnViewCollection()

            If m_dictClassifications.TryGetValue(classification.Key, columnKeys) = False Then
                Return lstColumns
            End If

            For Each columnKey In columnKeys
                ' Column keys that are not filtered in are skipped, so the result can be smaller
                ' than the stored set.
                col = m_oParent.FilteredInColumns.ItemOrNull(columnKey)
                If Not col Is Nothing Then
                    lstColumns.Add(col)
                End If
            Next

            Return lstColumns

        End Function

        '''<summary>
        ''' Returns an IReadOnlyList of a ColumnView object's classifications.
        ''' </summary>
        ''' <param name="item">ColumnView whose classifications are being queried</param>
        ''' <returns>Collection of Classification items</returns>
        Public Function ColumnClassifications(ByVal item As ColumnView) As ChainedReadOnlyCollection(Of ClassificationBase)

            Me.CheckDisposed()

            ' A HashSet lets each classification appear at most once.
            Dim lst As HashSet(Of ClassificationBase) = New HashSet(Of ClassificationBase)()

            Dim columnKey As Integer = item.Key
            Dim pair As KeyValuePair(Of Integer, HashSet(Of Integer))
            Dim classification As ClassificationBase

            ' Scans every classification, because the mapping is keyed by classification and not
            ' by column.
            For Each pair In m_dictClassifications
                If pair.Value.Contains(columnKey) Then
                    classification = m_oParent.ModelTable.Cube.Classifications._GetItem(pair.Key)
                    lst.Add(classification)
                End If
            Next

            Return New ChainedReadOnlyCollection(Of ClassificationBase)(lst, lst.Count, lst.FirstOrDefault)
        End Function

#End Region

#Region "Disposing"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return m_bIsDisposed
            End Get
        End Property

        Friend Sub _Dispose()
            ' Repeated calls do nothing, so disposal can be requested more than once.
            If IsDisposed = True Then
                Return
            End If

            Me.m_oParent = Nothing

            ' Clears the shared instance before releasing it, so holders of the dictionary from
            ' _DictionaryCopy also see it emptied.
            m_dictClassifications.Clear()

            Me.m_dictClassifications = Nothing
            Me.m_bIsDisposed = True
        End Sub

        Private Sub CheckDisposed()
            If IsDisposed = True Then
                ' Every public member that calls this throws ObjectDisposedException after
                ' _Dispose.
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

#End Region

    End Class

End Namespace
