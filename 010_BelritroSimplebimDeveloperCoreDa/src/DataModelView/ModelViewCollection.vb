' Keeps the model view instances that belong to one parent model in an ordered list and finds them
' by position or by instance guid through a linear scan. The Add overloads list a view, set its
' aggregating type and connect it to the parent model. Remove and Clear dispose views instead of
' taking them off the list directly; RemoveModelView is the member that removes a list entry.
' ReadFromFile and ReadFromLegacyFile rebuild one serialized model view from a section stream:
' they read a header of type guid, instance guid and section byte, get an instance from the
' reader's loader and re-key it to the stored guid. They then apply each following section to that
' view, mapping stored key values through the parent model's cube when the data comes from a newer
' version. GarbageCollect tears the collection down and marks it disposed, and Clear refuses to
' run after that.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Namespace DataModelView
    ''' <summary>
    ''' Represents the collection of all model view instances that are in use or
    ''' were used during the life of the containing model instance or loaded from 
    ''' file.
    ''' </summary>
    Public NotInheritable Class ModelViewCollection
        Implements IEnumerable(Of ModelView)

        ''' <summary>
        ''' Owning model. Add connects new views to it, and the read methods take the cube from it
        ''' for key mapping and row and classification lookups. GarbageCollect sets it to Nothing.
        ''' </summary>
        Private mParentModel As Model
        ''' <summary>
        ''' Backing store that keeps insertion order. Index lookups go straight to it, and guid
        ''' lookups scan it from the front. GarbageCollect sets it to Nothing.
        ''' </summary>
        Private mList As List(Of ModelView)
        ''' <summary>
        ''' Set only by GarbageCollect. Once it is True, a repeated GarbageCollect returns at once
        ''' and Clear throws through ThrowIfDisposed.
        ''' </summary>
        Private mIsDisposed As Boolean

        ''' <summary>
        ''' Creates a new collection for the given parent model
        ''' </summary>
        Friend Sub New(ByVal parent As Model)
            ' The parent is stored without a check, and every method that connects views or reads
            ' from a stream relies on it.
            mParentModel = parent
            mList = New List(Of ModelView)
        End Sub

        ''' <summary>
        ''' Gets the item at the specified index
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal index As Integer) As ModelView
            Get
                ' List(Of T) throws ArgumentOutOfRangeException for an index outside 0 to Count -
                ' 1, so callers must stay within Count.
                Return mList.Item(index)
            End Get
        End Property

        ''' <summary>
        ''' Gets the ModelView with the specified key
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As System.Guid) As ModelView
            Get
                ' A miss leaves Result at Nothing, so this indexer returns Nothing rather than
                ' throwing. If two views share a guid, the one earlier in the list wins.
                Dim Result As ModelView = Nothing
                Me.TryGetItemByInstanceGuid(key, Result)
                Return Result
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of items in the collection
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                ' Counts list entries. Disposed views that are still listed are counted too.
                Return mList.Count
            End Get
        End Property

        ''' <summary>
        ''' Transfers the model view to its new instance in a new model source
        ''' </summary>
        Friend Sub TransferModelViewInstance(ByVal currentInstanceGuid As System.Guid, ByVal targetInstanceGuid As System.Guid)
            ' TryGetItemByInstanceGuid writes this variable only on a hit.
            Dim Item As ModelView = Nothing

            ' When both guids are equal the call does nothing, so the view keeps its place in the
            ' list.
            If currentInstanceGuid = targetInstanceGuid Then Return
            ' On a hit the view is taken out, re-keyed and appended. After the call it sits at the
            ' end of the list under the target guid.
            If TryGetItemByInstanceGuid(currentInstanceGuid, Item) Then
                mList.Remove(Item)
                Item.TransferObjectInstance(targetInstanceGuid)
                mList.Add(Item)
            ElseIf Item IsNot Nothing Then
                Item.TransferObjectInstance(targetInstanceGuid)
            End If
        End Sub

        ''' <summary>
        ''' Adds a model view to the parent collection
        ''' </summary>
        Friend Sub AddModelView(ByVal modelView As ModelView)
            ' Unlike Add, this overload neither checks for duplicates nor connects the view to the
            ' parent model, so the caller is responsible for both.
            Me.mList.Add(modelView)
        End Sub

        ''' <summary>
        ''' Adds a model view data array of a given type to the model view collection and returns a value
        ''' indicating  whether it was successfully added
        ''' </summary>
        Public Function Add(ByVal item As ModelView, ByVal typeGuid As System.Guid) As Boolean
            ' The duplicate check uses List.Contains, which compares the item itself through
            ' Equals and not its instance guid. On a duplicate the method returns False and leaves
            ' the item unchanged.
            If Me.mList.Contains(item) Then
                Return False
            Else
                ' The item is listed before its type is set and it is connected. If either later
                ' call throws, the item stays in the list.
                Me.mList.Add(item)
                item.TransferAggregatingObject(typeGuid)
                item.ConnectToModel(mParentModel)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Adds a model view data array of a given type and given instance to the model view collection and 
        ''' returns a value indicating  whether it was successfully added or there is already an instance with
        ''' the given instance guid.
        ''' </summary>
        Public Function Add(ByVal item As ModelView, ByVal typeGuid As System.Guid, ByVal instanceGuid As System.Guid) As Boolean
            ' Only the item itself is checked here. The instanceGuid argument is not looked up
            ' among the other listed views.
            If Me.mList.Contains(item) Then
                Return False
            Else
                ' In this overload the view is re-keyed, typed and connected first and listed
                ' last. An exception in any of those calls therefore leaves it out of the list.
                item.TransferObjectInstance(instanceGuid)
                item.TransferAggregatingObject(typeGuid)
                item.ConnectToModel(mParentModel)
                Me.mList.Add(item)
                Return True
            End If
        End Function


        ''' <summary>
        ''' Clears the collection
        ''' </summary>
        Public Sub Clear()
            ' Snapshot of the current views that the dispose loop walks.
            Dim MyList As List(Of ModelView)
            Dim MyItem As ModelView
            ' Throws ObjectDisposedException once GarbageCollect has marked the collection
            ' disposed.
            Me.ThrowIfDisposed()
            MyList = New List(Of ModelView)
            ' The views are copied before any is disposed. If Dispose changes mList, the loop over
            ' the copy is unaffected, whereas a List enumerator would throw
            ' InvalidOperationException.
            For Each MyItem In Me : MyList.Add(MyItem) : Next
            For Each MyItem In MyList
                ' Clear itself removes nothing from mList. Whatever happens to the entries is left
                ' to each view's Dispose.
                MyItem.Dispose()
            Next
        End Sub

        ''' <summary>
        ''' Removes the model view instance from the collection. This call will
        ''' cause the model view itself to dispose, too.
        ''' </summary>
        Public Function Remove(ByVal item As ModelView) As Boolean
            ' Membership is captured before Dispose, so the result tells whether the view was
            ' listed at call time. The view is disposed either way, and a Nothing item throws
            ' NullReferenceException here.
            Dim WasListed As Boolean = Me.mList.Contains(item)
            item.Dispose()
            Return WasListed
        End Function

        ''' <summary>
        ''' Removes the model view instance from the collection.
        ''' </summary>
        Friend Sub RemoveModelView(ByVal item As ModelView)
            ' List.Remove drops only the first matching entry and does nothing when the item is
            ' absent.
            Me.mList.Remove(item)
        End Sub

        ''' <summary>
        ''' Returns a boolean value indicating whether the given key is found or not
        ''' </summary>
        Public Function Contains(ByVal key As System.Guid) As Boolean
            ' A linear scan over instance guids that returns True at the first match. An empty
            ' list returns False without entering the loop.
            Dim Index, UpperBound As Integer
            Dim CurrentKey As Guid

            UpperBound = Me.mList.Count - 1
            For Index = 0 To UpperBound
                CurrentKey = Me.mList.Item(Index).InstanceGuid
                If CurrentKey.Equals(key) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Tries to return an item with the given instance guid
        ''' </summary>
        Private Function TryGetItemByInstanceGuid(ByVal key As System.Guid, ByRef item As ModelView) As Boolean
            ' A linear scan that stops at the first view whose InstanceGuid equals key. The ByRef
            ' item is set only on a hit, so callers must initialise it themselves.
            Dim Index, UpperBound As Integer
            Dim KeyItem As ModelView
            Dim CurrentKey As Guid
            ' With an empty list UpperBound is -1, the loop body never runs and the method returns
            ' False.
            UpperBound = Me.mList.Count - 1
            For Index = 0 To UpperBound
                KeyItem = Me.mList.Item(Index)
                CurrentKey = KeyItem.InstanceGuid
                If CurrentKey.Equals(key) Then
                    item = KeyItem
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Garbage collects this collection
        ''' </summary>
        Friend Sub GarbageCollect()
            ' A second call returns at once, so a repeated teardown does not reach the Nothing
            ' list.
            If Me.IsDisposed Then Exit Sub
            ' Clear runs before mIsDisposed is set, so its ThrowIfDisposed check still passes
            ' during teardown.
            If Me.mList Is Nothing = False Then
                Me.Clear()
                ' From here on, members that touch mList, such as Count, the indexers and
                ' enumeration, have no list to work on.
                Me.mList = Nothing
            End If
            Me.mParentModel = Nothing
            Me.mIsDisposed = True
        End Sub


        ''' <summary>
        ''' True only after GarbageCollect has completed.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me.mIsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Throws ObjectDisposedException named after this type. Within this class only Clear calls
        ''' it.
        ''' </summary>
        Private Sub ThrowIfDisposed()
            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

        ''' <summary>
        ''' Hands out the list's own enumerator, so callers iterate the live list. Changing mList
        ''' during a For Each makes that enumerator throw InvalidOperationException, which is why
        ''' Clear iterates a copy.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ModelView) Implements System.Collections.Generic.IEnumerable(Of ModelView).GetEnumerator
            Return Me.mList.GetEnumerator
        End Function

        ''' <summary>
        ''' The non-generic IEnumerable member forwards to the generic enumerator above.
        ''' </summary>
        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function

        ''' <summary>
        ''' Reads a model view and its sections from the file
        ''' </summary>
        Friend Sub ReadFromFile(ByVal sr As StreamSectionReader, ByVal isNewerVersion As Boolean)
            'Lookup objects
            Dim ModelViewBufferInstance As ModelView
            ' Holds the view's filtered-in table for the FilteredInDefaults entry being read, or
            ' Nothing when that table is not filtered in.
            Dim FilteredInTable As TableView
            Dim FilteredInColumn As ColumnView
            Dim ModelViewBufferTypeGuid As Guid
            Dim ModelViewBufferInstanceGuid As Guid

            'Counts
            Dim ColumnClassificationCount As Integer
            Dim RowClassificationCount As Integer
            Dim ColumnCount As Integer

            'Lookup index values
            Dim ModelViewBufferClassificationKeyValue As Integer
            Dim ModelViewBufferClassification As ClassificationBase
            Dim ModelViewBufferTableKeyValue As Integer
            Dim TargetTableKeyValue As Integer
            Dim ModelViewBufferColumnKeyValue As Integer
            Dim ModelViewBufferRowKeyValue As Integer
            Dim ModelViewBufferTable As TableView
            Dim ModelViewBufferColumn As ColumnView
            Dim ModelViewBufferRow As RowView
            ' Row object resolved through the cube for newer-version data. InScopeRows is then
            ' indexed by this object instead of by key value.
            Dim ModelViewBufferRowKey As Row = Nothing

            Dim Index, ChildIndex, GrandChildIndex As Integer
            Dim CurrentSection As Cube.SectionType
            Dim TableIdentityKeyValue, DefaultColumnKeyValue, ColumnIdentityKeyValue As Integer
            Dim TargetCube As Cube
            Dim ModelViewBufferAppearance As String

            ' The cube supplies the Map methods used when isNewerVersion is True, as well as the
            ' classification and row lookups in both branches.
            TargetCube = CType(Me.mParentModel.Cube, Cube)

            ' Header order is fixed: type guid as a string value, instance guid as a string value,
            ' then one byte for the section type. New Guid throws FormatException if a stored
            ' string is not a guid.
            ModelViewBufferTypeGuid = New Guid(CStr(sr.ReadValue()))
            ModelViewBufferInstanceGuid = New Guid(CStr(sr.ReadValue()))
            CurrentSection = CType(sr.ReadByte(), Cube.SectionType)

            ' The loader comes from the reader and is asked for a view of this type and instance
            ' guid for the parent model.
            ModelViewBufferInstance = CType(sr.GetModelViewLoader(), IModelViewLoader).GetModelViewInstance _
                (ModelViewBufferTypeGuid, ModelViewBufferInstanceGuid, Me.mParentModel)

            ' With no instance the remaining model view data is skipped under a label built from
            ' the type guid. Nothing is added to the collection.
            If ModelViewBufferInstance Is Nothing Then
                sr.SkipSection("End of ModelView: " & ModelViewBufferTypeGuid.ToString)
                Exit Sub
            End If

            ' The section byte must announce a ModelView section. Any other section is skipped
            ' whole and the instance is left as the loader returned it.
            If CurrentSection <> Cube.SectionType.ModelView Then
                sr.SkipSection("" & CurrentSection.ToString)
                Exit Sub
            End If

            ' Re-keys the instance to the stored guid. This is a no-op when the guids already
            ' match; a listed instance with a different guid is moved to the end of the list.
            Me.TransferModelViewInstance(ModelViewBufferInstance.InstanceGuid, ModelViewBufferInstanceGuid)
            ' Connects the instance only when it has no model yet, so an instance already tied to
            ' a model is not connected again.
            If ModelViewBufferInstance.Model Is Nothing Then
                ModelViewBufferInstance.ConnectToModel(Me.mParentModel)
            End If
            ' Enters the body of the ModelView section. Each sub-section below is then read
            ' through TryReadSectionType until it reports no more.
            sr.BeginSection("")
            ' Events stay suspended for all sub-sections and are resumed with the same False
            ' argument after the loop.
            ModelViewBufferInstance.SuspendEvents(False)

            ' Each case must consume exactly its own section's values, since the next
            ' TryReadSectionType reads from wherever the previous case stopped. Section types
            ' without a case are skipped by Case Else.
            Do While Cube.TryReadSectionType(sr, CurrentSection)
                Select Case CurrentSection
                    Case Cube.SectionType.Metadata
                        ' Metadata is the only case that calls no BeginSection before reading. It
                        ' hands the reader straight to the MetadataCollection constructor and
                        ' replaces the view's metadata with the result.
                        ModelViewBufferInstance.SetMetadata(New MetadataCollection(sr, True))

                    Case Cube.SectionType.FilteredInDefaults
                        sr.BeginSection(CurrentSection.ToString)
                        ' The For limit is evaluated once, so one Int32, the table entry count, is
                        ' read here. Each entry is then: table key, table identity key, default
                        ' column key, column count, and column count pairs of column key and
                        ' column identity key.
                        For Index = 1 To sr.ReadInt32
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            TableIdentityKeyValue = sr.ReadInt32
                            DefaultColumnKeyValue = sr.ReadInt32
                            If isNewerVersion Then
                                ' Newer-version keys are translated to the current cube's keys
                                ' before lookup; older data is used as stored. The stored key is
                                ' kept, though the translated one is used for the lookup.
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ColumnCount = sr.ReadInt32
                            ' FilteredInTables returns Nothing for a table that is not filtered in
                            ' on this view, which selects the skipping branch.
                            FilteredInTable = CType(ModelViewBufferInstance.FilteredInTables.Item(TargetTableKeyValue), TableView)
                            If FilteredInTable Is Nothing Then
                                'Skip the columns of a table that is not filtered in
                                For ChildIndex = 1 To ColumnCount
                                    ' Both values of each pair are still read so the stream lines
                                    ' up with the next table entry.
                                    ModelViewBufferColumnKeyValue = sr.ReadInt32
                                    ColumnIdentityKeyValue = sr.ReadInt32
                                Next
                            Else
                                ' A value of -1 marks "no default identity" and resets the table.
                                ' Any other value is mapped first for newer-version data, and -1
                                ' is never passed to MapIdentityKeyValue.
                                If TableIdentityKeyValue = -1 Then
                                    FilteredInTable.ResetDefaultIdentity()
                                Else
                                    If isNewerVersion Then TableIdentityKeyValue = TargetCube.MapIdentityKeyValue(TableIdentityKeyValue)
                                    FilteredInTable.SetDefaultIdentity(TableIdentityKeyValue)
                                End If
                                ' A value of -1 clears the default column. If the mapped key names
                                ' no filtered-in column, the current default column is left as it
                                ' was.
                                If DefaultColumnKeyValue = -1 Then
                                    FilteredInTable.DefaultColumn = Nothing
                                Else
                                    If isNewerVersion Then DefaultColumnKeyValue = TargetCube.MapColumnKeyValue(DefaultColumnKeyValue)
                                    FilteredInColumn = CType(FilteredInTable.FilteredInColumns.GetItemByKeyValue(DefaultColumnKeyValue), ColumnView)
                                    If FilteredInColumn IsNot Nothing Then
                                        FilteredInTable.DefaultColumn = FilteredInColumn
                                    End If
                                End If
                                ' Example: table key 5, identity -1, default column 12 and column
                                ' count 2 followed by pairs (7, 3) and (9, -1). The table identity
                                ' resets, column 12 becomes the default if filtered in, column 7
                                ' gets identity 3 (mapped if newer) and column 9 is reset.
                                For ChildIndex = 1 To ColumnCount
                                    ModelViewBufferColumnKeyValue = sr.ReadInt32
                                    ColumnIdentityKeyValue = sr.ReadInt32
                                    ' The column key is mapped before the lookup. Columns that are
                                    ' not filtered in are read and ignored.
                                    If isNewerVersion Then ModelViewBufferColumnKeyValue = TargetCube.MapColumnKeyValue(ModelViewBufferColumnKeyValue)
                                    FilteredInColumn = CType(FilteredInTable.FilteredInColumns.GetItemByKeyValue(ModelViewBufferColumnKeyValue), ColumnView)
                                    If FilteredInColumn IsNot Nothing Then
                                        If ColumnIdentityKeyValue = -1 Then
                                            FilteredInColumn.ResetDefaultIdentity()
                                        Else
                                            If isNewerVersion Then ColumnIdentityKeyValue = TargetCube.MapIdentityKeyValue(ColumnIdentityKeyValue)
                                            FilteredInColumn.SetDefaultIdentity(ColumnIdentityKeyValue)
                                        End If
                                    End If
                                Next
                            End If
                        Next

                    Case Cube.SectionType.Classifications
                        ' Existing classifications are cleared first, so the section replaces the
                        ' view's classifications rather than merging with them. Three blocks
                        ' follow, each led by its own count: table, column and row
                        ' classifications.
                        ModelViewBufferInstance.ClearClassifications()
                        sr.BeginSection(CurrentSection.ToString)

                        'table classifications
                        For Index = 1 To sr.ReadInt32
                            ' Each table block entry is a classification key followed by a count
                            ' of table keys. The classification is resolved once and applied to
                            ' every in-scope table in that list.
                            ModelViewBufferClassificationKeyValue = sr.ReadInt32
                            If isNewerVersion Then ModelViewBufferClassificationKeyValue = TargetCube.MapClassificationKeyValue(ModelViewBufferClassificationKeyValue)
                            ModelViewBufferClassification = CType(TargetCube.Classifications.GetItemByKeyValue(ModelViewBufferClassificationKeyValue), ClassificationBase)
                            For ChildIndex = 1 To sr.ReadInt32
                                ModelViewBufferTableKeyValue = sr.ReadInt32
                                If isNewerVersion Then
                                    TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                                Else
                                    TargetTableKeyValue = ModelViewBufferTableKeyValue
                                End If
                                ' Tables outside the view's InScopeTables are skipped after their
                                ' key has been read, so the stream stays aligned.
                                ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                                If ModelViewBufferTable IsNot Nothing Then
                                    ' Classifications attach to tables at model view level, while
                                    ' column and row classifications below attach to each
                                    ' TableView.
                                    ModelViewBufferInstance.TableClassifications.Add(ModelViewBufferClassification, ModelViewBufferTable)
                                End If
                            Next
                        Next

                        'column classifications
                        For Index = 1 To sr.ReadInt32
                            ' Each column block entry is a table key, a classification count, and
                            ' for each classification its key, a column count and that many column
                            ' keys.
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            ColumnClassificationCount = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            ' For an out-of-scope table every nested value is read without mapping
                            ' or lookup, only to advance the stream.
                            If ModelViewBufferTable Is Nothing Then
                                For ChildIndex = 1 To ColumnClassificationCount
                                    ModelViewBufferClassificationKeyValue = sr.ReadInt32
                                    ColumnCount = sr.ReadInt32
                                    For GrandChildIndex = 1 To ColumnCount
                                        ModelViewBufferColumnKeyValue = sr.ReadInt32
                                    Next
                                Next
                            Else
                                For ChildIndex = 1 To ColumnClassificationCount
                                    ModelViewBufferClassificationKeyValue = sr.ReadInt32
                                    If isNewerVersion Then ModelViewBufferClassificationKeyValue = TargetCube.MapClassificationKeyValue(ModelViewBufferClassificationKeyValue)
                                    ModelViewBufferClassification = CType(TargetCube.Classifications.GetItemByKeyValue(ModelViewBufferClassificationKeyValue), ClassificationBase)
                                    ColumnCount = sr.ReadInt32
                                    For GrandChildIndex = 1 To ColumnCount
                                        ModelViewBufferColumnKeyValue = sr.ReadInt32
                                        If isNewerVersion Then ModelViewBufferColumnKeyValue = TargetCube.MapColumnKeyValue(ModelViewBufferColumnKeyValue)
                                        ' The column key is mapped for newer data and then looked
                                        ' up in the table's InScopeColumns. Columns not in scope
                                        ' are dropped.
                                        ModelViewBufferColumn = CType(ModelViewBufferTable.InScopeColumns.Item(ModelViewBufferColumnKeyValue), ColumnView)
                                        If ModelViewBufferColumn IsNot Nothing Then
                                            ModelViewBufferTable.ColumnClassifications.Add(ModelViewBufferClassification, ModelViewBufferColumn)
                                        End If
                                    Next
                                Next
                            End If
                        Next

                        'row classifications
                        For Index = 1 To sr.ReadInt32
                            ' Each row block entry is a table key, a classification count, and for
                            ' each classification its key, a row count and that many row keys.
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            RowClassificationCount = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            If ModelViewBufferTable Is Nothing Then
                                For ChildIndex = 1 To RowClassificationCount
                                    ModelViewBufferClassificationKeyValue = sr.ReadInt32
                                    ' The row count is read as the loop limit. The row keys are
                                    ' only consumed because the table is not in scope.
                                    For GrandChildIndex = 1 To sr.ReadInt32
                                        ModelViewBufferRowKeyValue = sr.ReadInt32
                                    Next
                                Next
                            Else
                                For ChildIndex = 1 To RowClassificationCount
                                    ModelViewBufferClassificationKeyValue = sr.ReadInt32
                                    If isNewerVersion Then ModelViewBufferClassificationKeyValue = TargetCube.MapClassificationKeyValue(ModelViewBufferClassificationKeyValue)
                                    ModelViewBufferClassification = CType(TargetCube.Classifications.GetItemByKeyValue(ModelViewBufferClassificationKeyValue), ClassificationBase)
                                    For GrandChildIndex = 1 To sr.ReadInt32
                                        ModelViewBufferRowKeyValue = sr.ReadInt32
                                        If isNewerVersion Then
                                            ' Newer-version rows are resolved through the cube
                                            ' using the stored, unmapped table key and the row
                                            ' key. When TryGetRow fails, Continue For moves to the
                                            ' next row key of the innermost loop, after that key
                                            ' has been read.
                                            If Not TargetCube.TryGetRow(ModelViewBufferTableKeyValue, ModelViewBufferRowKeyValue, ModelViewBufferRowKey) Then Continue For
                                            ' InScopeRows is indexed by the Row object here and by
                                            ' the stored row key value in the older branch.
                                            ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows(ModelViewBufferRowKey), RowView)
                                        Else
                                            ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows.Item(ModelViewBufferRowKeyValue), RowView)
                                        End If
                                        If ModelViewBufferRow IsNot Nothing Then
                                            ModelViewBufferTable.RowClassifications.Add(ModelViewBufferClassification, ModelViewBufferRow)
                                        End If
                                    Next
                                Next
                            End If
                        Next

                    ' Each entry is a table key, the table's appearance string, a row count, and
                    ' pairs of row key and row appearance string.
                    Case Cube.SectionType.Appearance3DOverrides
                        sr.BeginSection(CurrentSection.ToString)
                        For Index = 1 To sr.ReadInt32
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            If ModelViewBufferTable Is Nothing Then
                                ' For a table that is not in scope, its appearance string and
                                ' every row pair are read and discarded.
                                sr.ReadValue()
                                For ChildIndex = 1 To sr.ReadInt32
                                    sr.ReadInt32()
                                    sr.ReadValue()
                                Next
                            Else
                                ModelViewBufferAppearance = CStr(sr.ReadValue())
                                ' An empty or Nothing table appearance leaves the table's override
                                ' untouched. Row appearances below are applied even when empty.
                                If Not String.IsNullOrEmpty(ModelViewBufferAppearance) Then
                                    ModelViewBufferTable.SetAppearance3DOverride(ModelViewBufferAppearance)
                                End If
                                For ChildIndex = 1 To sr.ReadInt32
                                    ModelViewBufferRowKeyValue = sr.ReadInt32
                                    If isNewerVersion Then
                                        ' Unlike the row classifications, which use TryGetRow and
                                        ' skip unknown rows, this branch calls GetRow directly.
                                        ModelViewBufferRowKey = CType(TargetCube.GetRow(ModelViewBufferTableKeyValue, ModelViewBufferRowKeyValue), Row)
                                        ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows(ModelViewBufferRowKey), RowView)
                                    Else
                                        ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows.Item(ModelViewBufferRowKeyValue), RowView)
                                    End If
                                    ' The appearance is read before the row check so the stream
                                    ' advances even when the row is not in scope.
                                    ModelViewBufferAppearance = CStr(sr.ReadValue())
                                    If ModelViewBufferRow IsNot Nothing Then
                                        ModelViewBufferRow.SetAppearance3DOverride(ModelViewBufferAppearance)
                                    End If
                                Next
                            End If
                        Next

                    Case Cube.SectionType.ViewState
                        sr.BeginSection(CurrentSection.ToString)
                        ' View state is read by the model view itself, which receives the same
                        ' version flag for its own key mapping.
                        ModelViewBufferInstance.ReadFromFile(sr, isNewerVersion)

                    Case Cube.SectionType.Settings
                        sr.BeginSection("")
                        ' Settings are opened with an empty label and built by the
                        ' ModelViewSettings constructor straight from the reader.
                        ModelViewBufferInstance.SetSettings(New ModelViewSettings(sr))

                    Case Cube.SectionType.Appearance3DNodeOverrides
                        sr.BeginSection(CurrentSection.ToString)
                        ' Each entry is a table key, a row count, and for each row its key
                        ' followed by node override data. That data is read by the row's own
                        ' override object, so its length is defined there.
                        For Index = 1 To sr.ReadInt32
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            For ChildIndex = 1 To sr.ReadInt32
                                ModelViewBufferRowKeyValue = sr.ReadInt32
                                If isNewerVersion Then
                                    ModelViewBufferRowKey = CType(TargetCube.GetRow(ModelViewBufferTableKeyValue, ModelViewBufferRowKeyValue), Row)
                                    ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows(ModelViewBufferRowKey), RowView)
                                Else
                                    ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows.Item(ModelViewBufferRowKeyValue), RowView)
                                End If
                                ' The parent model's cube is passed so the node override can map
                                ' its own stored keys for newer-version data.
                                ModelViewBufferRow.Appearance3DNodeOverride.ReadFromFile(sr, isNewerVersion, CType(Me.mParentModel.Cube, Cube))
                            Next
                        Next

                    ' The layout matches Appearance3DOverrides: table key, table appearance, row
                    ' count, then pairs of row key and appearance string.
                    Case Cube.SectionType.Appearance2DOverrides
                        sr.BeginSection(CurrentSection.ToString)
                        For Index = 1 To sr.ReadInt32
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            If ModelViewBufferTable Is Nothing Then
                                ' Discards the table appearance and every row pair of a table that
                                ' is not in scope, keeping the stream aligned.
                                sr.ReadValue()
                                For ChildIndex = 1 To sr.ReadInt32
                                    sr.ReadInt32()
                                    sr.ReadValue()
                                Next
                            Else
                                ModelViewBufferAppearance = CStr(sr.ReadValue())
                                ' An empty table appearance keeps the current 2D override, while
                                ' row appearances are applied as read.
                                If Not String.IsNullOrEmpty(ModelViewBufferAppearance) Then
                                    ModelViewBufferTable.SetAppearance2DOverride(ModelViewBufferAppearance)
                                End If
                                For ChildIndex = 1 To sr.ReadInt32
                                    ModelViewBufferRowKeyValue = sr.ReadInt32
                                    If isNewerVersion Then
                                        ModelViewBufferRowKey = CType(TargetCube.GetRow(ModelViewBufferTableKeyValue, ModelViewBufferRowKeyValue), Row)
                                        ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows(ModelViewBufferRowKey), RowView)
                                    Else
                                        ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows.Item(ModelViewBufferRowKeyValue), RowView)
                                    End If
                                    ' The row's appearance is read before the in-scope check so
                                    ' that each pair is always consumed.
                                    ModelViewBufferAppearance = CStr(sr.ReadValue())
                                    If ModelViewBufferRow IsNot Nothing Then
                                        ModelViewBufferRow.SetAppearance2DOverride(ModelViewBufferAppearance)
                                    End If
                                Next
                            End If
                        Next

                    ' This mirrors Appearance3DNodeOverrides: per table a row count, then per row
                    ' a key followed by data read by the row's 2D node override.
                    Case Cube.SectionType.Appearance2DNodeOverrides
                        sr.BeginSection(CurrentSection.ToString)
                        For Index = 1 To sr.ReadInt32
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            For ChildIndex = 1 To sr.ReadInt32
                                ModelViewBufferRowKeyValue = sr.ReadInt32
                                If isNewerVersion Then
                                    ModelViewBufferRowKey = CType(TargetCube.GetRow(ModelViewBufferTableKeyValue, ModelViewBufferRowKeyValue), Row)
                                    ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows(ModelViewBufferRowKey), RowView)
                                Else
                                    ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows.Item(ModelViewBufferRowKeyValue), RowView)
                                End If
                                ' Node override data is read by the row's own override object,
                                ' which gets the version flag and the parent cube for key mapping.
                                ModelViewBufferRow.Appearance2DNodeOverride.ReadFromFile(sr, isNewerVersion, CType(Me.mParentModel.Cube, Cube))
                            Next
                        Next

                    Case Else
                        ' Unrecognised section types are skipped under their own name, so data
                        ' written by other versions does not break the loop.
                        sr.SkipSection("" & CurrentSection.ToString)
                End Select
            Loop

            ' Resumes the events suspended before the section loop, with the same False argument.
            ModelViewBufferInstance.ResumeEvents(False)
        End Sub

        ''' <summary>
        ''' Reads a model view and its sections from a file of the older layout
        ''' </summary>
        Friend Sub ReadFromLegacyFile(ByVal sr As StreamSectionReader, ByVal isNewerVersion As Boolean)
            'Lookup objects
            Dim ModelViewBufferInstance As ModelView
            Dim FilteredInTable As TableView
            Dim FilteredInColumn As ColumnView
            Dim ModelViewBufferTypeGuid As Guid
            Dim ModelViewBufferInstanceGuid As Guid

            'Counts
            Dim ColumnClassificationCount As Integer
            Dim RowClassificationCount As Integer
            Dim ColumnCount As Integer

            'Lookup index values
            Dim ModelViewBufferClassificationKeyValue As Integer
            Dim ModelViewBufferClassification As ClassificationBase
            Dim ModelViewBufferTableKeyValue As Integer
            Dim TargetTableKeyValue As Integer
            Dim ModelViewBufferColumnKeyValue As Integer
            Dim ModelViewBufferRowKeyValue As Integer
            Dim ModelViewBufferTable As TableView
            Dim ModelViewBufferColumn As ColumnView
            Dim ModelViewBufferRow As RowView
            Dim ModelViewBufferRowKey As Row = Nothing

            Dim Index, ChildIndex, GrandChildIndex As Integer
            Dim CurrentSection As Cube.SectionType
            Dim TableIdentityKeyValue, DefaultColumnKeyValue, ColumnIdentityKeyValue As Integer
            Dim TargetCube As Cube
            Dim ModelViewBufferAppearance As String

            ' The same cube is used as in ReadFromFile for key mapping and for row and
            ' classification lookups.
            TargetCube = CType(Me.mParentModel.Cube, Cube)

            ' The header is read the same way as in ReadFromFile: type guid string, instance guid
            ' string, section byte.
            ModelViewBufferTypeGuid = New Guid(CStr(sr.ReadValue()))
            ModelViewBufferInstanceGuid = New Guid(CStr(sr.ReadValue()))
            CurrentSection = CType(sr.ReadByte(), Cube.SectionType)

            ' The instance is obtained from the reader's loader for this type and instance guid,
            ' as in ReadFromFile.
            ModelViewBufferInstance = CType(sr.GetModelViewLoader(), IModelViewLoader).GetModelViewInstance _
                (ModelViewBufferTypeGuid, ModelViewBufferInstanceGuid, Me.mParentModel)

            ' A missing instance makes the rest of this model view's data be skipped under a label
            ' built from the type guid.
            If ModelViewBufferInstance Is Nothing Then
                sr.SkipSection("End of ModelView: " & ModelViewBufferTypeGuid.ToString)
                Exit Sub
            End If

            ' A first section other than ModelView is skipped and the method returns without
            ' reading sub-sections.
            If CurrentSection <> Cube.SectionType.ModelView Then
                sr.SkipSection("" & CurrentSection.ToString)
                Exit Sub
            End If

            ' Re-keys the instance to the stored guid; when the guids differ this moves a listed
            ' instance to the end of the list.
            Me.TransferModelViewInstance(ModelViewBufferInstance.InstanceGuid, ModelViewBufferInstanceGuid)
            If ModelViewBufferInstance.Model Is Nothing Then
                ModelViewBufferInstance.ConnectToModel(Me.mParentModel)
            End If
            sr.BeginSection("")
            ModelViewBufferInstance.SuspendEvents(False)

            ' Only FilteredInDefaults, Classifications and Appearance3DOverrides have cases here.
            ' Metadata, view state, settings, 2D overrides and node overrides all fall to Case
            ' Else and are skipped.
            Do While Cube.TryReadSectionType(sr, CurrentSection)
                Select Case CurrentSection
                    Case Cube.SectionType.FilteredInDefaults
                        sr.BeginSection(CurrentSection.ToString)
                        ' The entry layout and -1 sentinels are the same as the FilteredInDefaults
                        ' case in ReadFromFile.
                        For Index = 1 To sr.ReadInt32
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            TableIdentityKeyValue = sr.ReadInt32
                            DefaultColumnKeyValue = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ColumnCount = sr.ReadInt32
                            FilteredInTable = CType(ModelViewBufferInstance.FilteredInTables.Item(TargetTableKeyValue), TableView)
                            If FilteredInTable Is Nothing Then
                                'Skip the columns of a table that is not filtered in
                                For ChildIndex = 1 To ColumnCount
                                    ModelViewBufferColumnKeyValue = sr.ReadInt32
                                    ColumnIdentityKeyValue = sr.ReadInt32
                                Next
                            Else
                                If TableIdentityKeyValue = -1 Then
                                    FilteredInTable.ResetDefaultIdentity()
                                Else
                                    If isNewerVersion Then TableIdentityKeyValue = TargetCube.MapIdentityKeyValue(TableIdentityKeyValue)
                                    FilteredInTable.SetDefaultIdentity(TableIdentityKeyValue)
                                End If
                                If DefaultColumnKeyValue = -1 Then
                                    FilteredInTable.DefaultColumn = Nothing
                                Else
                                    If isNewerVersion Then DefaultColumnKeyValue = TargetCube.MapColumnKeyValue(DefaultColumnKeyValue)
                                    FilteredInColumn = CType(FilteredInTable.FilteredInColumns.GetItemByKeyValue(DefaultColumnKeyValue), ColumnView)
                                    If FilteredInColumn IsNot Nothing Then
                                        FilteredInTable.DefaultColumn = FilteredInColumn
                                    End If
                                End If
                                For ChildIndex = 1 To ColumnCount
                                    ModelViewBufferColumnKeyValue = sr.ReadInt32
                                    ColumnIdentityKeyValue = sr.ReadInt32
                                    If isNewerVersion Then ModelViewBufferColumnKeyValue = TargetCube.MapColumnKeyValue(ModelViewBufferColumnKeyValue)
                                    FilteredInColumn = CType(FilteredInTable.FilteredInColumns.GetItemByKeyValue(ModelViewBufferColumnKeyValue), ColumnView)
                                    If FilteredInColumn IsNot Nothing Then
                                        If ColumnIdentityKeyValue = -1 Then
                                            FilteredInColumn.ResetDefaultIdentity()
                                        Else
                                            If isNewerVersion Then ColumnIdentityKeyValue = TargetCube.MapIdentityKeyValue(ColumnIdentityKeyValue)
                                            FilteredInColumn.SetDefaultIdentity(ColumnIdentityKeyValue)
                                        End If
                                    End If
                                Next
                            End If
                        Next

                    Case Cube.SectionType.Classifications
                        ' Unlike ReadFromFile, which calls ClearClassifications, this path calls
                        ' ResetClassifications before reading the three classification blocks.
                        ModelViewBufferInstance.ResetClassifications()
                        sr.BeginSection(CurrentSection.ToString)

                        'table classifications
                        For Index = 1 To sr.ReadInt32
                            ' Each entry is a classification key followed by a list of table keys,
                            ' the same layout as in ReadFromFile.
                            ModelViewBufferClassificationKeyValue = sr.ReadInt32
                            If isNewerVersion Then ModelViewBufferClassificationKeyValue = TargetCube.MapClassificationKeyValue(ModelViewBufferClassificationKeyValue)
                            ModelViewBufferClassification = CType(TargetCube.Classifications.GetItemByKeyValue(ModelViewBufferClassificationKeyValue), ClassificationBase)
                            For ChildIndex = 1 To sr.ReadInt32
                                ModelViewBufferTableKeyValue = sr.ReadInt32
                                If isNewerVersion Then
                                    TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                                Else
                                    TargetTableKeyValue = ModelViewBufferTableKeyValue
                                End If
                                ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                                If ModelViewBufferTable IsNot Nothing Then
                                    ModelViewBufferInstance.TableClassifications.Add(ModelViewBufferClassification, ModelViewBufferTable)
                                End If
                            Next
                        Next

                        'column classifications
                        For Index = 1 To sr.ReadInt32
                            ' Each column block entry is a table key, a classification count, and
                            ' per classification a key, a column count and that many column keys.
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            ColumnClassificationCount = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            If ModelViewBufferTable Is Nothing Then
                                For ChildIndex = 1 To ColumnClassificationCount
                                    ModelViewBufferClassificationKeyValue = sr.ReadInt32
                                    ColumnCount = sr.ReadInt32
                                    For GrandChildIndex = 1 To ColumnCount
                                        ModelViewBufferColumnKeyValue = sr.ReadInt32
                                    Next
                                Next
                            Else
                                For ChildIndex = 1 To ColumnClassificationCount
                                    ModelViewBufferClassificationKeyValue = sr.ReadInt32
                                    If isNewerVersion Then ModelViewBufferClassificationKeyValue = TargetCube.MapClassificationKeyValue(ModelViewBufferClassificationKeyValue)
                                    ModelViewBufferClassification = CType(TargetCube.Classifications.GetItemByKeyValue(ModelViewBufferClassificationKeyValue), ClassificationBase)
                                    ColumnCount = sr.ReadInt32
                                    For GrandChildIndex = 1 To ColumnCount
                                        ModelViewBufferColumnKeyValue = sr.ReadInt32
                                        If isNewerVersion Then ModelViewBufferColumnKeyValue = TargetCube.MapColumnKeyValue(ModelViewBufferColumnKeyValue)
                                        ModelViewBufferColumn = CType(ModelViewBufferTable.InScopeColumns.Item(ModelViewBufferColumnKeyValue), ColumnView)
                                        If ModelViewBufferColumn IsNot Nothing Then
                                            ModelViewBufferTable.ColumnClassifications.Add(ModelViewBufferClassification, ModelViewBufferColumn)
                                        End If
                                    Next
                                Next
                            End If
                        Next

                        'row classifications
                        For Index = 1 To sr.ReadInt32
                            ' Each row block entry follows the ReadFromFile layout. With newer
                            ' data, rows missing from the cube are skipped through TryGetRow.
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            RowClassificationCount = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            If ModelViewBufferTable Is Nothing Then
                                For ChildIndex = 1 To RowClassificationCount
                                    ModelViewBufferClassificationKeyValue = sr.ReadInt32
                                    For GrandChildIndex = 1 To sr.ReadInt32
                                        ModelViewBufferRowKeyValue = sr.ReadInt32
                                    Next
                                Next
                            Else
                                For ChildIndex = 1 To RowClassificationCount
                                    ModelViewBufferClassificationKeyValue = sr.ReadInt32
                                    If isNewerVersion Then ModelViewBufferClassificationKeyValue = TargetCube.MapClassificationKeyValue(ModelViewBufferClassificationKeyValue)
                                    ModelViewBufferClassification = CType(TargetCube.Classifications.GetItemByKeyValue(ModelViewBufferClassificationKeyValue), ClassificationBase)
                                    For GrandChildIndex = 1 To sr.ReadInt32
                                        ModelViewBufferRowKeyValue = sr.ReadInt32
                                        If isNewerVersion Then
                                            ' Continue For acts on the innermost loop, so only
                                            ' this row key is dropped and reading goes on with the
                                            ' next key.
                                            If Not TargetCube.TryGetRow(ModelViewBufferTableKeyValue, ModelViewBufferRowKeyValue, ModelViewBufferRowKey) Then Continue For
                                            ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows(ModelViewBufferRowKey), RowView)
                                        Else
                                            ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows.Item(ModelViewBufferRowKeyValue), RowView)
                                        End If
                                        If ModelViewBufferRow IsNot Nothing Then
                                            ModelViewBufferTable.RowClassifications.Add(ModelViewBufferClassification, ModelViewBufferRow)
                                        End If
                                    Next
                                Next
                            End If
                        Next

                    Case Cube.SectionType.Appearance3DOverrides
                        sr.BeginSection(CurrentSection.ToString)
                        ' Each entry is a table key, a table appearance and pairs of row key and
                        ' appearance string. Out-of-scope tables are read and discarded.
                        For Index = 1 To sr.ReadInt32
                            ModelViewBufferTableKeyValue = sr.ReadInt32
                            If isNewerVersion Then
                                TargetTableKeyValue = TargetCube.MapTableKeyValue(ModelViewBufferTableKeyValue)
                            Else
                                TargetTableKeyValue = ModelViewBufferTableKeyValue
                            End If
                            ModelViewBufferTable = CType(ModelViewBufferInstance.InScopeTables.Item(TargetTableKeyValue), TableView)
                            If ModelViewBufferTable Is Nothing Then
                                sr.ReadValue()
                                For ChildIndex = 1 To sr.ReadInt32
                                    sr.ReadInt32()
                                    sr.ReadValue()
                                Next
                            Else
                                ModelViewBufferAppearance = CStr(sr.ReadValue())
                                If Not String.IsNullOrEmpty(ModelViewBufferAppearance) Then
                                    ModelViewBufferTable.SetAppearance3DOverride(ModelViewBufferAppearance)
                                End If
                                For ChildIndex = 1 To sr.ReadInt32
                                    ModelViewBufferRowKeyValue = sr.ReadInt32
                                    If isNewerVersion Then
                                        ModelViewBufferRowKey = CType(TargetCube.GetRow(ModelViewBufferTableKeyValue, ModelViewBufferRowKeyValue), Row)
                                        ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows(ModelViewBufferRowKey), RowView)
                                    Else
                                        ModelViewBufferRow = CType(ModelViewBufferTable.InScopeRows.Item(ModelViewBufferRowKeyValue), RowView)
                                    End If
                                    ' The row appearance is read before the in-scope check so
                                    ' every pair is consumed.
                                    ModelViewBufferAppearance = CStr(sr.ReadValue())
                                    If ModelViewBufferRow IsNot Nothing Then
                                        ModelViewBufferRow.SetAppearance3DOverride(ModelViewBufferAppearance)
                                    End If
                                Next
                            End If
                        Next

                    Case Else
                        ' Every section this older layout does not handle is skipped by name, so
                        ' the loop moves on to the next section type.
                        sr.SkipSection("" & CurrentSection.ToString)
                End Select
            Loop

            ' Resumes the events suspended before the loop.
            ModelViewBufferInstance.ResumeEvents(False)
        End Sub

    End Class

End Namespace
