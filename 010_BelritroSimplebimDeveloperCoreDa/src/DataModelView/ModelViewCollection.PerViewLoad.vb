Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.Collections


Namespace DataModelView


    '''<summary>
    ''' The collection of specific <see cref="ModelView"/> objects of this <see cref="DataModel.Model"/>. 
    ''' The <see cref="ModelView.InstanceGuid">ModelViewGuid</see> is used as the key of the internal dictionary.
    '''</summary>
    Public Class ModelViewCollection
        Inherits ChainedKeyedCollection(Of Guid, ModelView)

        ''' <summary>
        ''' Set once by the constructor and cleared by DisposeCollection.
        ''' </summary>
        Private _Model As Model

        '''<summary>
        ''' Private flag indicating if the data collection has been disposed or not.
        '''</summary> 
        Private _isDisposed As Boolean

        ''' <summary>
        ''' The view at a position in enumeration order (the Model pieces loop over their views by index;
        ''' the other copy, ModelViewCollection.vb, has this indexer over its list).
        ''' </summary>
        Default Friend Overloads ReadOnly Property Item(ByVal index As Integer) As ModelView
            Get
                Return Me.ElementAt(index)
            End Get
        End Property

#Region "Component interface"
        ''' <summary>
        ''' Creates a new instance of <see cref="ModelViewCollection"/>.
        ''' </summary>
        ''' <param name="parent">The parent <see cref="DataModel.Model">Data Model</see>.</param>
        Friend Sub New(parent As Model)

            MyBase.New()

            Me._Model = parent
        End Sub


        ''' <summary>
        ''' The <see cref="ModelView.InstanceGuid">ModelView GUID</see> is used as the key of the internal dictionary.
        ''' </summary>
        ''' <returns>The 128-bit unique identifier <see cref="System.Guid"/>.</returns>
        Protected Overrides Function GetKeyForItem(item As ModelView) As Global.System.Guid
            ' The key is the view's InstanceGuid at the time of insertion. A contained view must
            ' change its GUID through ChangeInstanceGuid so the key stays in step.
            Return item.InstanceGuid
        End Function


        ''' <summary>
        ''' Deserializes a <see cref="ModelView"/> object into this <see cref="ModelViewCollection"/>.
        ''' The instance is created by the external <see cref="IModelViewLoader"/> loader object.
        ''' </summary>
        ''' <param name="sr">The reader of the stream section.</param>
        ''' <param name="mapKeys">True if the stored keys are mapped through the cube.</param>
        Friend Sub Load(sr As StreamSectionReader, mapKeys As Boolean)

            Dim appearance3DOverride As String
            Dim classificationInstance As ClassificationBase
            Dim classificationKeyValue As Integer
            Dim columnClassificationCount As Integer
            Dim columnCount As Integer
            Dim columnKeyValue As Integer
            Dim inScopeColumn As ColumnView
            Dim filteredInColumn As ColumnView
            Dim columnIdentityValue As Integer
            Dim defaultColumnKeyValue As Integer
            Dim defaultIdentityValue As Integer
            Dim i As Integer
            Dim instanceGuid As Guid
            Dim j As Integer
            Dim k As Integer
            Dim mappedTableKeyValue As Integer
            Dim loadedModelView As ModelView
            Dim currentCube As Cube
            Dim rowClassificationCount As Integer
            Dim rowCount As Integer
            Dim loadedRowView As RowView
            Dim sectionType As Cube.SectionType
            Dim rowKeyValue As Integer
            Dim tableKeyValue As Integer
            Dim classificationCount As Integer
            Dim count As Integer
            Dim inScopeTable As TableView
            Dim filteredInTable As TableView
            Dim typeGuid As Guid

            'every view has the Datamodel as parent 
            currentCube = Me._Model.Cube

            'type and instance Guid at start of every model view
            typeGuid = New Guid(sr.ReadString())
            instanceGuid = New Guid(sr.ReadString())
            ' The section type is checked only after the view instance has been created by the
            ' loader.
            sectionType = CType(sr.ReadByte(), Cube.SectionType)

            'create the model view instance by type Guid
            loadedModelView = sr.ModelViewLoader().GetModelViewInstance(typeGuid, instanceGuid, Me._Model)

            If loadedModelView Is Nothing Then
                sr.ReportError("" & typeGuid.ToString())
                Return
            End If

            If sectionType <> Cube.SectionType.ModelView Then
                sr.ReportError("" & sectionType.ToString())
                Return
            End If

            ' Gives the loaded view the GUID stored in the file, so its identity survives a save
            ' and load. When the loader already produced this GUID, ChangeInstanceGuid returns
            ' without doing anything. A view not yet in the collection is given the GUID directly.
            If Me.Contains(loadedModelView.InstanceGuid) Then
                Me.ChangeInstanceGuid(loadedModelView.InstanceGuid, instanceGuid)
            Else
                loadedModelView.SetInstanceGuid(instanceGuid)
            End If

            ' Connects the view only when the loader returned it without a model.
            If loadedModelView.Model Is Nothing Then
                loadedModelView.ConnectToModel(Me._Model)
            End If

            sr.CheckSectionName("")

            ' Paired with ResumeEvents after the section loop. Any new exit from inside the loop
            ' must also resume events on the view.
            loadedModelView.SuspendEvents(False)

            ' Reads sections until ReadCubeStreamPartition returns False (the 0 end marker). Each known
            ' section checks its own name before reading its content.
            Do While Cube.ReadCubeStreamPartition(sr, sectionType)

                Select Case sectionType

                    Case Cube.SectionType.FilteredInDefaults

                        sr.CheckSectionName(sectionType.ToString())

                        'filtered in tables with their default identity and default column
                        count = sr.ReadInt32()

                        ' Each table entry holds tableKey, defaultIdentity, defaultColumnKey and
                        ' columnCount, followed by columnCount pairs of (columnKey, identity). For
                        ' example, with count = 1 and columnCount = 2, 4 + 2 * 2 = 8 Int32 values
                        ' follow the count.
                        For i = 1 To count

                            tableKeyValue = sr.ReadInt32()
                            defaultIdentityValue = sr.ReadInt32()
                            defaultColumnKeyValue = sr.ReadInt32()

                            If mapKeys Then
                                mappedTableKeyValue = currentCube.MapTableKey(tableKeyValue)
                            Else
                                mappedTableKeyValue = tableKeyValue
                            End If

                            columnCount = sr.ReadInt32()

                            filteredInTable = loadedModelView.FilteredInTables.Item(mappedTableKeyValue)

                            If filteredInTable IsNot Nothing Then

                                ' -1 marks "no default" and is never passed through
                                ' TranslateIdentityKey. Only real keys are mapped.
                                If defaultIdentityValue = -1 Then
                                    filteredInTable.ResetDefaultIdentity()
                                Else
                                    If mapKeys Then
                                        defaultIdentityValue = currentCube.TranslateIdentityKey(defaultIdentityValue)
                                    End If
                                    filteredInTable.SetDefaultIdentityByKeyValue(defaultIdentityValue)
                                End If

                                ' -1 clears the default column. A mapped key that is not among the
                                ' filtered-in columns leaves the current default unchanged.
                                If defaultColumnKeyValue = -1 Then
                                    filteredInTable.DefaultColumn = Nothing
                                Else
                                    If mapKeys Then
                                        defaultColumnKeyValue = currentCube.MapColumnKey(defaultColumnKeyValue)
                                    End If
                                    filteredInColumn = filteredInTable.FilteredInColumns.GetColumn(defaultColumnKeyValue)
                                    If filteredInColumn IsNot Nothing Then
                                        filteredInTable.DefaultColumn = filteredInColumn
                                    End If
                                End If

                                'columns with their default identity
                                For j = 1 To columnCount

                                    columnKeyValue = sr.ReadInt32()
                                    columnIdentityValue = sr.ReadInt32()

                                    If mapKeys Then
                                        columnKeyValue = currentCube.MapColumnKey(columnKeyValue)
                                    End If

                                    filteredInColumn = filteredInTable.FilteredInColumns.GetColumn(columnKeyValue)

                                    If filteredInColumn IsNot Nothing Then
                                        If columnIdentityValue = -1 Then
                                            filteredInColumn.ResetDefaultIdentity()
                                        Else
                                            If mapKeys Then
                                                columnIdentityValue = currentCube.TranslateIdentityKey(columnIdentityValue)
                                            End If
                                            filteredInColumn.SetDefaultIdentity(columnIdentityValue)
                                        End If
                                    End If

                                Next

                            Else

                                'skip the columns of an unknown table
                                For j = 1 To columnCount
                                    columnKeyValue = sr.ReadInt32()
                                    columnIdentityValue = sr.ReadInt32()
                                Next

                            End If

                        Next

                    Case Cube.SectionType.Classifications

                        ' Cleared before reading, so a Classifications section replaces the view's
                        ' classifications instead of merging with them.
                        loadedModelView.ClearClassifications()

                        sr.CheckSectionName(sectionType.ToString())

                        'table classifications
                        classificationCount = sr.ReadInt32()

                        For i = 1 To classificationCount

                            classificationKeyValue = sr.ReadInt32()

                            If mapKeys Then
                                classificationKeyValue = currentCube.TranslateClassificationKey(classificationKeyValue)
                            End If

                            classificationInstance = currentCube.Classifications.Item(classificationKeyValue)

                            ' Each entry here is one table key, so a table that is not in scope
                            ' needs no extra skipping.
                            count = sr.ReadInt32()

                            For j = 1 To count

                                tableKeyValue = sr.ReadInt32()

                                If mapKeys Then
                                    mappedTableKeyValue = currentCube.MapTableKey(tableKeyValue)
                                Else
                                    mappedTableKeyValue = tableKeyValue
                                End If

                                inScopeTable = loadedModelView.InScopeTables.Item(mappedTableKeyValue)

                                If inScopeTable IsNot Nothing Then
                                    loadedModelView.TableClassifications.Add(classificationInstance, inScopeTable)
                                End If

                            Next

                        Next

                        'column classifications
                        count = sr.ReadInt32()

                        ' Layout per table: tableKey and classification count, then for each
                        ' classification its key, a column count and that many column keys.
                        For i = 1 To count

                            tableKeyValue = sr.ReadInt32()
                            columnClassificationCount = sr.ReadInt32()

                            If mapKeys Then
                                mappedTableKeyValue = currentCube.MapTableKey(tableKeyValue)
                            Else
                                mappedTableKeyValue = tableKeyValue
                            End If

                            inScopeTable = loadedModelView.InScopeTables.Item(mappedTableKeyValue)

                            If inScopeTable IsNot Nothing Then

                                For j = 1 To columnClassificationCount

                                    classificationKeyValue = sr.ReadInt32()

                                    If mapKeys Then
                                        classificationKeyValue = currentCube.TranslateClassificationKey(classificationKeyValue)
                                    End If

                                    classificationInstance = currentCube.Classifications.Item(classificationKeyValue)

                                    columnCount = sr.ReadInt32()

                                    For k = 1 To columnCount

                                        columnKeyValue = sr.ReadInt32()

                                        If mapKeys Then
                                            columnKeyValue = currentCube.MapColumnKey(columnKeyValue)
                                        End If

                                        inScopeColumn = inScopeTable.InScopeColumns.Item(columnKeyValue)

                                        If inScopeColumn IsNot Nothing Then
                                            inScopeTable.ColumnClassifications.Add(classificationInstance, inScopeColumn)
                                        End If

                                    Next

                                Next

                            Else

                                'skip the column classifications of an unknown table
                                For j = 1 To columnClassificationCount

                                    classificationKeyValue = sr.ReadInt32()
                                    columnCount = sr.ReadInt32()

                                    For k = 1 To columnCount
                                        columnKeyValue = sr.ReadInt32()
                                    Next

                                Next

                            End If

                        Next

                        'row classifications
                        count = sr.ReadInt32()

                        ' Same layout as the column classifications, but with row keys in place of
                        ' column keys.
                        For i = 1 To count

                            tableKeyValue = sr.ReadInt32()
                            rowClassificationCount = sr.ReadInt32()

                            If mapKeys Then
                                mappedTableKeyValue = currentCube.MapTableKey(tableKeyValue)
                            Else
                                mappedTableKeyValue = tableKeyValue
                            End If

                            inScopeTable = loadedModelView.InScopeTables.Item(mappedTableKeyValue)

                            If inScopeTable IsNot Nothing Then

                                For j = 1 To rowClassificationCount

                                    classificationKeyValue = sr.ReadInt32()

                                    If mapKeys Then
                                        classificationKeyValue = currentCube.TranslateClassificationKey(classificationKeyValue)
                                    End If

                                    classificationInstance = currentCube.Classifications.Item(classificationKeyValue)

                                    rowCount = sr.ReadInt32()

                                    For k = 1 To rowCount

                                        rowKeyValue = sr.ReadInt32()

                                        ' A row keeps its key within its table, also when merging
                                        ' (only table keys are mapped); a row not in scope is skipped.
                                        loadedRowView = Nothing
                                        inScopeTable.InScopeRows.TryGetRow(rowKeyValue, loadedRowView)

                                        If loadedRowView IsNot Nothing Then
                                            inScopeTable.RowClassifications.Add(classificationInstance, loadedRowView)
                                        End If

                                    Next

                                Next

                            Else

                                'skip the row classifications of an unknown table
                                For j = 1 To rowClassificationCount

                                    classificationKeyValue = sr.ReadInt32()
                                    rowCount = sr.ReadInt32()

                                    For k = 1 To rowCount
                                        rowKeyValue = sr.ReadInt32()
                                    Next

                                Next

                            End If

                        Next

                    Case Cube.SectionType.Appearance3DOverrides

                        sr.CheckSectionName(sectionType.ToString())

                        'table and row 3D appearance overrides
                        count = sr.ReadInt32()

                        ' Layout per table: tableKey, the table override string, a row count, then
                        ' for each row its key and override string.
                        For i = 1 To count

                            tableKeyValue = sr.ReadInt32()

                            If mapKeys Then
                                mappedTableKeyValue = currentCube.MapTableKey(tableKeyValue)
                            Else
                                mappedTableKeyValue = tableKeyValue
                            End If

                            inScopeTable = loadedModelView.InScopeTables.Item(mappedTableKeyValue)

                            If inScopeTable IsNot Nothing Then

                                appearance3DOverride = sr.ReadString()

                                ' A null or empty table override leaves the table's override
                                ' unchanged. Row overrides below are applied even when their
                                ' string is empty.
                                If Not String.IsNullOrEmpty(appearance3DOverride) Then
                                    inScopeTable.SetAppearance3DOverride(appearance3DOverride)
                                End If

                                rowCount = sr.ReadInt32()

                                For j = 1 To rowCount

                                    rowKeyValue = sr.ReadInt32()

                                    ' As with row classifications, the row is looked up by its key
                                    ' in the (mapped) table view.
                                    loadedRowView = Nothing
                                    inScopeTable.InScopeRows.TryGetRow(rowKeyValue, loadedRowView)

                                    ' The row override string is read whether or not the row view
                                    ' is found, so the next row entry starts at the right place in
                                    ' the stream.
                                    appearance3DOverride = sr.ReadString()

                                    If loadedRowView IsNot Nothing Then
                                        loadedRowView.SetAppearance3DOverride(appearance3DOverride)
                                    End If

                                Next

                            Else

                                'skip the overrides of an unknown table
                                sr.ReadString()

                                rowCount = sr.ReadInt32()

                                For j = 1 To rowCount
                                    sr.ReadInt32()
                                    sr.ReadString()
                                Next

                            End If

                        Next

                    Case Else

                        sr.ReportError("" & sectionType.ToString())

                End Select

            Loop

            loadedModelView.ResumeEvents(False)

        End Sub
#End Region


#Region "Public interface"
        ''' <summary>
        ''' Changes the <see cref="ModelView.InstanceGuid">ModelView GUID</see> of a <see cref="ModelView"/> object of this <see cref="ModelViewCollection"/> object.
        ''' </summary>
        ''' <param name="oldInstanceGuid">The current <see cref="ModelView.InstanceGuid">ModelView GUID</see>.</param>
        ''' <param name="newInstanceGuid">The new <see cref="ModelView.InstanceGuid">ModelView GUID</see>.</param>
        Friend Sub ChangeInstanceGuid(oldInstanceGuid As Guid, newInstanceGuid As Guid)

            Dim existingModelView As ModelView

            existingModelView = Nothing

            ' Same GUID: nothing to re-key.
            If oldInstanceGuid = newInstanceGuid Then
                Return
            End If

            ' The dictionary key comes from InstanceGuid when an item is inserted, so the view is
            ' removed, given its new GUID and added again. Changing the GUID in place would leave
            ' the entry stored under the old key.
            If TryGetItem(oldInstanceGuid, existingModelView) Then

                MyBase.Remove(existingModelView)
                existingModelView.SetInstanceGuid(newInstanceGuid)
                Add(existingModelView)

            Else

                existingModelView.SetInstanceGuid(newInstanceGuid)

            End If

        End Sub


        '''<summary>
        ''' Adds a new object to this <see cref="ModelViewCollection"/>.
        '''</summary>
        ''' <param name="item">The <see cref="ModelView"/> object to add.</param>
        ''' <param name="typeGuid">The type GUID of the <see cref="ModelView"/>.</param>
        ''' <returns>Returns a <see cref="Boolean">True</see> value if successful; <see cref="Boolean">False</see> otherwise.</returns>
        Public Overloads Function Add(item As ModelView, typeGuid As Guid) As Boolean

            ' A duplicate GUID returns False and leaves the item untouched. Otherwise the item is
            ' added first, then given its type GUID and connected to the model.
            If Not Me.Contains(item.InstanceGuid) Then

                Me.Add(item)

                item.SetTypeGuid(typeGuid)

                item.ConnectToModel(Me._Model)

                Return True

            Else

                Return False

            End If

        End Function


        ''' <summary>
        ''' Adds a new object with a user defined GUID to this <see cref="ModelViewCollection"/>.
        ''' </summary>
        ''' <param name="item">The <see cref="ModelView"/> object to add.</param>
        ''' <param name="typeGuid">The type GUID of the <see cref="ModelView"/>.</param>
        ''' <param name="instanceGuid">The instance GUID of the <see cref="ModelView"/>.</param>
        ''' <returns>Returns a <see cref="Boolean">True</see> value if successful; <see cref="Boolean">False</see> otherwise.</returns>
        Public Overloads Function Add(item As ModelView, typeGuid As Guid, instanceGuid As Guid) As Boolean

            ' The GUID is set before Me.Add because GetKeyForItem reads InstanceGuid when the item
            ' is inserted.
            If Not Contains(instanceGuid) Then

                item.SetInstanceGuid(instanceGuid)
                item.SetTypeGuid(typeGuid)
                item.ConnectToModel(Me._Model)
                Me.Add(item)
                Return True

            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Scans the items and compares each current InstanceGuid instead of using a key lookup, so
        ''' the cost grows with the number of views.
        ''' </summary>
        Public Overloads Function Contains(key As Guid) As Boolean

            For Each value As ModelView In Me

                If value.InstanceGuid.Equals(key) Then

                    Return True

                End If

            Next

            Return False

        End Function


        Public Overloads Sub Clear()

            Dim modelViewList As List(Of ModelView)
            Dim item As ModelView

            Me.ThrowIfDisposed()

            ' Disposes views from a copied list, so any change to the collection caused by
            ' disposing a view does not break the enumeration. Clear itself removes no entry
            ' directly.
            modelViewList = New List(Of ModelView)

            For Each item In Me

                modelViewList.Add(item)

            Next

            For Each item In modelViewList

                item.Dispose()

            Next

        End Sub

        ''' <summary>
        ''' Disposes the view and always returns False. It does not remove the entry itself.
        ''' </summary>
        Public Shadows Function Remove(item As ModelView) As Boolean
            item.Dispose()
            Return False
        End Function


        ''' <summary>
        ''' Remove the specific <see cref="ModelView"/> object of this <see cref="ModelViewCollection"/> object.
        ''' </summary>
        ''' <param name="item">The <see cref="ModelView"/> object to remove.</param>
        Friend Sub RemoveModelView(item As ModelView)
            ' Removes by key without disposing the view.
            MyBase.Remove(item.InstanceGuid)
        End Sub

        ''' <summary>
        ''' Disposes this <see cref="Collections.ChainedKeyedCollection(Of TKey, TItem)">Collection</see>, but is not thread safe. To be thread safe,
        ''' an appropriate <see cref="Threading.SpinLock"/>, <see cref="Threading.Semaphore"/>, or other mechanism should
        ''' be used.
        ''' </summary>
        Friend Sub DisposeCollection()

            ' Repeated calls do nothing once the collection is disposed.
            If Me.IsDisposed Then
                Return
            End If

            ' Must run before _isDisposed is set, because Clear throws ObjectDisposedException on
            ' a disposed collection.
            Me.Clear()

            ' Load and the Add overloads use _Model, so the collection cannot serve them after
            ' disposal.
            Me._Model = Nothing

            Me._isDisposed = True

        End Sub


        '''<summary>
        ''' The disposing status of this <see cref="Collections.ChainedKeyedCollection(Of TKey, TItem)">Collection</see>.
        '''</summary> 
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me._isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Throws an ObjectDisposedException if this <see cref="Collections.ChainedKeyedCollection(Of TKey, TItem)">Collection</see> is disposed.
        ''' </summary>
        Private Sub ThrowIfDisposed()

            If Me.IsDisposed Then Throw New ObjectDisposedException(Me.[GetType]().FullName)

        End Sub
#End Region


    End Class

End Namespace
