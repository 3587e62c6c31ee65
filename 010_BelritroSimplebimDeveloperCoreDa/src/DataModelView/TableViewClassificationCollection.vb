Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModelView

    ''' <summary>
    ''' Relates classifications defined in a holon model with the tables of the holon model. 
    ''' Maintains involution to allow simultaneous traversals in both directions:
    ''' Involution to find all the tables related to a classification, and
    ''' vice versa, to find all the classifications related to a table
    ''' </summary>

    Public NotInheritable Class TableViewClassificationCollection

        ''' <summary>
        ''' Data family model view
        ''' </summary>

        Private _model As ModelView

        ''' <summary>
        ''' Relationship classification-tables
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' Key = classification id; Value = Collection of table id's defined within the model view, classified with this classification
        ''' </remarks>

        Private _classTables As Dictionary(Of Integer, HashSet(Of Integer))

        ''' <summary>
        ''' Track disposition 
        ''' </summary>

        Private _disposed As Boolean

        ''' <summary>
        ''' Initializes a new instance of TableViewClassificationCollection.
        ''' </summary>

        Friend Sub New(ByVal model As ModelView)
            _model = model
            _classTables = New Dictionary(Of Integer, HashSet(Of Integer))
        End Sub

        ''' <summary>
        ''' Replaces the contents of this instance with a deep copy of another instance.
        ''' </summary>
        ''' 
        ''' <param name="source">Instance whose classification-table bindings are copied</param>

        Friend Sub CopyFrom(ByVal source As TableViewClassificationCollection)
            ' A new dictionary replaces the current one, so earlier links are discarded rather
            ' than merged. Links go through BindClassificationTo, not Add, so the model gets no
            ' OnClassificationAdded call for copied links.
            _classTables = New Dictionary(Of Integer, HashSet(Of Integer))
            For Each pair As KeyValuePair(Of Integer, HashSet(Of Integer)) In source._classTables
                ' The classification is looked up by key in this model's cube, not taken from the
                ' source's model.
                Dim cls As ClassificationBase = _model.Cube.Classifications.Item(pair.Key)
                For Each id As Integer In pair.Value
                    Dim tab As TableView = _model.InScopeTables.Item(id)
                    ' Tables not in this model's InScopeTables are skipped, so their links are not
                    ' copied.
                    If Not tab Is Nothing Then BindClassificationTo(cls, tab)
                Next id
            Next pair
        End Sub

        ''' <summary>
        ''' Invoked from TableView.Classifications collection.
        ''' Associates a table with a classification.
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification to be bound</param>
        ''' <param name="table">Table to be joined to the classification</param>
        ''' <returns>True if the classification-table binding succeeded.
        ''' False if the classification-table binding already existed, and no action was taken.</returns>

        Public Function Add(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
            ' The model is told only about a new link. A duplicate returns False without any
            ' notification.
            If BindClassificationTo(classification, table) Then
                _model.RaiseTableClassificationAdded(classification, table)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Associates a classification with a table
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification</param>
        ''' <param name="table">Table</param>
        ''' 
        ''' <returns>
        ''' An indication of whether the classification was added to the table
        ''' The classification is not added if the classification was already associated with the table
        ''' </returns>
        ''' 
        ''' <remarks>
        ''' This is a private function in addition to the public one and there is nothing to return to the model view. The model view is already updated in the respective public function
        ''' </remarks>

        Private Function BindClassificationTo(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
            Dim tables As HashSet(Of Integer)
            ' A set is created only when the classification has none yet. The next lines always
            ' add a table to it, so no empty set is ever stored.
            If (_classTables.TryGetValue(classification.Key.Value, tables) = False) Then
                tables = New HashSet(Of Integer)
                _classTables.Add(classification.Key.Value, tables)
            ElseIf (tables.Contains(table.KeyValue)) Then
                ' A duplicate leaves the set unchanged, which lets Add skip the notification.
                Return False
            End If
            tables.Add(table.KeyValue)
            Return True
        End Function

        ''' <summary>
        ''' Invoked from TableView.Classifications collection.
        ''' Removes the association betewen a table and a classification
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification to be unbound from the table</param>
        ''' <param name="table">Table to be unbound</param>
        ''' <returns>True if the classification-table association was successfully deleted.
        ''' False if the classification-table association did not exist, and no action was taken.</returns>

        Public Function Remove(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
            ' The model is told only when a link really existed and was removed.
            If UnbindClassificationFrom(classification, table) Then
                _model.RaiseTableClassificationRemoved(classification, table)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Disassociates a classification from a table
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification</param>
        ''' <param name="table">Table</param>
        ''' 
        ''' <returns>
        ''' An indication as to whether the classification was removed from the table.
        ''' The classification is not removed if the classification is not associated with the table 
        ''' </returns>
        ''' 
        ''' <remarks>
        ''' This is a private function in addition to the public one and there is nothing to return to the model view. The model view is automatically updated in the respective public function
        ''' </remarks>

        Private Function UnbindClassificationFrom(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
            Dim tables As HashSet(Of Integer)
            If _classTables.TryGetValue(classification.Key.Value, tables) Then
                If (tables.Contains(table.KeyValue)) Then
                    tables.Remove(table.KeyValue)
                    ' Dropping the emptied set keeps the rule that every key in _classTables has
                    ' at least one table. HasClassifiedTables and WriteStream rely on this rule.
                    If (tables.Count = 0) Then _classTables.Remove(classification.Key.Value)
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Determines whether a classification is associated with a table
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification to be tested</param>
        ''' <param name="table">Table to test for the classification</param>
        ''' <returns>True if the classification is associated with the table</returns>

        Public Function HasClassification(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
            Dim tables As HashSet(Of Integer)
            ' A classification with no key here has no linked tables.
            If _classTables.TryGetValue(classification.Key.Value, tables) Then
                Return tables.Contains(table.KeyValue)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Determines whether at least one table window is classified with a classification.
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification to be tested</param>
        ''' <param name="includeChildClassifications">Specifies if the classification's children need to be evaluated too</param>
        ''' <returns>True if the classification is associated to at least one table window</returns>

        Public Function HasClassifiedTables(ByVal classification As ClassificationBase, ByVal includeChildClassifications As Boolean) As Boolean
            Dim cls As List(Of ClassificationBase)
            If includeChildClassifications Then
                ' Because no empty set is stored, ContainsKey alone proves at least one linked
                ' table. Checking the classification first avoids walking its descendants when it
                ' is linked itself.
                If _classTables.ContainsKey(classification.Key.Value) Then
                    Return True
                End If
                cls = New List(Of ClassificationBase)
                CollateChildren(classification, cls)
                ' Now cls contains all the descendants of the given classification
                For Each ch As ClassificationBase In cls
                    If _classTables.ContainsKey(ch.Key.Value) Then
                        Return True
                    End If
                Next ch
                Return False
            Else
                ' Without descendants, this is the same key test as above.
                Return _classTables.ContainsKey(classification.Key.Value)
            End If
        End Function

        ''' <summary>
        ''' Returns a collection of tables associated with a classification.
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification to be considered</param>
        ''' <returns>Collection of tables associated with the given classification</returns>

        Public Function ClassifiedTables(ByVal classification As ClassificationBase) As TableViewCollection
            ' Only tables linked directly to the classification are returned.
            Return ClassifiedTables(classification, False)
        End Function

        ''' <summary>
        ''' Returns a collection of tables associated with a classification.
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification to be considered.</param>
        ''' <param name="includeChildClassifications">Specifies wether to include the children of the classification.</param>
        ''' <returns>
        ''' The collection of tables associated with the given classification,
        ''' and optionally the collection of tables associated with the children of the given classification.
        ''' </returns>

        Public Function ClassifiedTables(ByVal classification As ClassificationBase, ByVal includeChildClassifications As Boolean) As TableViewCollection

            ' Result collection to be returned
            Dim res As New TableViewCollection
            ' Tables from each relationship are stored in following colllection
            Dim tbls As HashSet(Of Integer)
            ' Child classifications from given classification to be considered if requested
            Dim childClasses As New List(Of ClassificationBase)

            Dim tid As Integer
            Dim tab As TableView

            ' We are interested in tables associated with the given classification
            childClasses.Add(classification)
            If includeChildClassifications Then
                ' We are interested in tables associated also with all its descendant classifications
                ' TFS 2836 : Include descendant classifications
                CollateChildren(classification, childClasses)
            End If

            For Each cls As ClassificationBase In childClasses
                If _classTables.TryGetValue(cls.Key.Value, tbls) Then
                    For Each tid In tbls
                        ' Tables not in the model's FilteredInTables are left out of the result.
                        ' CopyFrom uses InScopeTables instead.
                        tab = _model.FilteredInTables.Item(tid)
                        If tab Is Nothing = False Then
                            ' A table linked to both the classification and one of its descendants
                            ' is passed to res.Add once for each link.
                            res.Add(tab)
                        End If
                    Next tid
                End If
            Next cls
            Return res
        End Function

        ''' <summary>
        ''' Retrieves all the descendant classifications of a given classification.
        ''' </summary>
        ''' 
        ''' <param name="classification">Classification whose children will be collated</param>
        ''' <param name="list">
        ''' Collection of descendant classifications of the given classification.
        ''' New children are added to this collection in the course of execution.
        ''' </param>

        Private Sub CollateChildren(ByVal classification As ClassificationBase, ByVal list As List(Of ClassificationBase))
            If classification.HasChildren Then
                Dim cls As ClassificationBase
                ' Depth-first pre-order: each child is added before its own descendants, so a
                ' subtree follows its parent in the list.
                For Each cls In classification.Children
                    list.Add(cls)
                    CollateChildren(cls, list)
                Next cls
            End If
        End Sub

        ''' <summary>
        ''' Gets a value indicating whether the data family model view has being disposed.
        ''' </summary>

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes the data family model view
        ''' </summary>

        Friend Sub Dispose()
            ' Repeated calls do nothing.
            If IsDisposed Then Return
            _model = Nothing
            _classTables.Clear()
            ' After disposal the dictionary is Nothing, so no other member may be called on this
            ' instance.
            _classTables = Nothing
            _disposed = True
        End Sub

        ''' <summary>
        ''' Stores the collection of classified tables to the data cube's custom data storage.
        ''' </summary>
        ''' 
        ''' <param name="writer">Stream writer for current data cube</param>

        Friend Sub WriteStream(ByVal writer As StreamSectionWriter)
            ' Layout is the number of classifications, then for each one its key, its table count
            ' and that many table keys. For example, classification 5 linked to tables 10 and 11
            ' gives 1, 5, 2, 10, 11. The reader must read in this same order. Because no empty set
            ' is ever stored, every table count written is at least 1.
            writer.Write(_classTables.Count)
            For Each pair As KeyValuePair(Of Integer, HashSet(Of Integer)) In _classTables
                Dim clskey As Integer = pair.Key
                Dim tabs As HashSet(Of Integer) = pair.Value
                writer.Write(clskey)
                writer.Write(tabs.Count)
                For Each tabkey As Integer In tabs
                    writer.Write(tabkey)
                Next tabkey
            Next pair
        End Sub

    End Class

End Namespace
