Imports System.Threading
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.ComponentModel
Imports jalroNia.Core.Application

Namespace DataModelView

    Partial Public MustInherit Class ModelView : Implements IDisposable, IWithAppearance3D, IComparable(Of ModelView)

        ''' <summary>
        ''' Maps a classification id to the number of row views that carry it. Only ids with a count
        ''' of at least 1 are kept as keys.
        ''' </summary>
        Private _rowViewsClassifications As New Dictionary(Of Integer, Integer)
        ''' <summary>
        ''' Maps a classification id to the number of columns that carry it. Only ids with a count
        ''' of at least 1 are kept as keys.
        ''' </summary>
        Private _columnClassifications As New Dictionary(Of Integer, Integer)
        Private _isUpdating As Boolean
        Private _collectChanges As Boolean
        ''' <summary>
        ''' Holds the notices queued while an update runs with collection on.
        ''' </summary>
        Private _pendingChanges As ModelViewChangeEventArgs

#Region "events"


        ''' <summary>
        ''' Raise the event that a classification was added to the given rows.
        ''' </summary>
        Friend Sub RaiseRowClassificationAdded(ByVal classification As ClassificationBase, ByVal rows As RowViewCollection)
            If Me.IsSuspendedEvents Then
                If _suspendedEventsCollected Then
                    ' Each branch builds its own args object, so nothing is allocated when the
                    ' notice is dropped.
                    _modelViewChangeEvents.Add(New RowViewClassificationEventArgs(classification, rows, True))
                End If
            Else
                RaiseEvent RowClassificationAdded(Me, New RowViewClassificationEventArgs(classification, rows, True))
            End If
        End Sub

        ''' <summary>
        ''' Raise the event that a classification was removed from the given rows.
        ''' </summary>
        Friend Sub RaiseRowClassificationRemoved(ByVal classification As ClassificationBase, ByVal rows As RowViewCollection)
            If Me.IsSuspendedEvents Then
                If _suspendedEventsCollected Then
                    _modelViewChangeEvents.Add(New RowViewClassificationEventArgs(classification, rows, False))
                End If
            Else
                RaiseEvent RowClassificationRemoved(Me, New RowViewClassificationEventArgs(classification, rows, False))
            End If
        End Sub

        ''' <summary>
        ''' Raise the event that the appearance override of the given rows changed.
        ''' </summary>
        Friend Sub RaiseRowViewAppearance3DOverrideChanged(ByVal appearance As Appearance3D, ByVal rows As RowViewCollection)
            If IsSuspendedEvents Then
                If _suspendedEventsCollected Then
                    _modelViewChangeEvents.Add(New RowViewAppearance3DOverrideEventArgs(appearance, rows))
                End If
            Else
                RaiseEvent RowViewAppearance3DOverrideChanged(Me, New RowViewAppearance3DOverrideEventArgs(appearance, rows))
            End If
        End Sub

        ''' <summary>
        ''' Raise the event that a row view group was added.
        ''' </summary>
        Friend Sub RaiseRowViewGroupAdded(ByVal group As RowViewGroup)
            Dim args As RowViewGroupAddedEventArgs = Nothing
            If Me.IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
            args = New RowViewGroupAddedEventArgs(group)
            If Me.IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupAdded(Me, args)
            End If
        End Sub


        ''' <summary>
        ''' Raise the event that all row view groups were cleared.
        ''' </summary>
        Friend Sub RaiseRowViewGroupsCleared()
            Dim args As RowViewGroupsClearedEventArgs = Nothing
            ' As with a single group removal, the filtered-in set is cleared even when no notice
            ' will be raised or queued.
            Me.FilteredInGroups.Clear()
            If Me.IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
            args = New RowViewGroupsClearedEventArgs()
            If Me.IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupsCleared(Me, args)
            End If
        End Sub

        ''' <summary>
        ''' Raise the event that the filtered in status of a row view group changed.
        ''' </summary>
        Friend Sub RaiseRowViewGroupFilteredInStatusChanged(ByVal group As RowViewGroup, ByVal filteredIn As Boolean)
            Dim args As RowViewGroupFilteredInStatusChangedEventArgs = Nothing
            If Me.IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
            args = New RowViewGroupFilteredInStatusChangedEventArgs(group, filteredIn)
            If Me.IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupFilteredInStatusChanged(Me, args)
            End If
        End Sub

        ''' <summary>
        ''' Raise the event that the filtered in row view groups were cleared.
        ''' </summary>
        Friend Sub RaiseRowViewGroupFilteredInCleared()
            Dim args As RowViewGroupFilteredInClearedEventArgs = Nothing
            If Me.IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
            args = New RowViewGroupFilteredInClearedEventArgs()
            If Me.IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupFilteredInCleared(Me, args)
            End If
        End Sub

#End Region

#Region "filter: filtered model"

        ''' <summary>
        ''' Get the collection of filtered tables.
        ''' </summary>      
        ''' <remarks>
        ''' This is a thread safe property.
        ''' The returned collection is a readonly snapshot and cannot be modified.
        ''' </remarks>
        Public ReadOnly Property FilteredInTables As ModelViewFilteredInTableCollection
            Get
                EnsureSnapshots()
                Return _filteredInTables
            End Get
        End Property
        ''' <summary>
        ''' Get the collection of in scope tables.
        ''' </summary>      
        ''' <remarks>
        ''' This is a thread safe property.
        ''' The returned collection is a readonly snapshot and cannot be modified.
        ''' </remarks>
        Public ReadOnly Property InScopeTables As ModelViewInscopeTableCollection
            Get
                EnsureSnapshots()
                Return _inScopeTables
            End Get
        End Property

        ''' <summary>
        ''' Get the dictionary of filtered tables. 
        ''' </summary>       
        ''' <remarks>The returned dictionary is a copy and will not be updated when the collection changes.</remarks>                
        Private ReadOnly Property FilteredInTableDictionary As Dictionary(Of TableKey, TableView)
            Get
                ' A new dictionary is built on every access, so each lookup walks all filtered-in
                ' tables. Add throws if two filtered-in tables share a key.
                Dim output As New Dictionary(Of TableKey, TableView)
                For Each r In Me.FilteredInTables
                    output.Add(r.Key, r)
                Next
                Return output
            End Get
        End Property

#End Region

#Region "filter: table classifications"

        ''' <summary>
        ''' Get the collection of table classifications.
        ''' </summary>      
        ''' <remarks>
        ''' This is a thread safe property.
        ''' The returned collection is a readonly snapshot and cannot be modified.
        ''' </remarks>
        Public ReadOnly Property TableClassifications As TableViewClassificationCollection
            Get
                EnsureSnapshots()
                Return _tableClassifications
            End Get
        End Property

        ''' <summary>
        ''' Adds the given row view classification to the given rows.
        ''' </summary>      
        Protected Friend Overridable Sub AddRowViewClassificicationRequested(classification As ClassificationBase, rows As RowViewCollection)
            ' can be overriden by derived implementations.
        End Sub
        ''' <summary>
        ''' Removes the given row view classification to the given rows.
        ''' </summary>      
        Protected Friend Overridable Sub RemoveRowViewClassificicationRequested(classification As ClassificationBase, rows As RowViewCollection)
            ' can be overriden by derived implementations.
        End Sub

        ''' <summary>
        ''' Factory to create a set of rowview collections for each table.
        ''' </summary>
        Private Function RowViewCollectionPerTable(ByVal rowViews As RowViewCollection) As Dictionary(Of TableKey, RowViewCollection)

            ' Groups the row views by the key of their table. Within each group the input order is
            ' kept. An empty input gives an empty dictionary.
            Dim rowViewsByTable As New Dictionary(Of TableKey, RowViewCollection)

            Dim tableRowViews As RowViewCollection = Nothing

            ' The disposed check runs before any row view is read.
            Me.CheckDisposed()

            For Each rowView In rowViews

                ' When TryGetValue fails, it sets tableRowViews to Nothing, so a new collection
                ' must be created and registered before the row is added.
                If Not rowViewsByTable.TryGetValue(rowView.Table.Key, tableRowViews) Then
                    tableRowViews = New RowViewCollection
                    rowViewsByTable.Add(rowView.Table.Key, tableRowViews)
                End If

                tableRowViews.Add(rowView)
            Next

            Return rowViewsByTable

        End Function

#End Region

#Region "filter: rowview classifications"

        ''' <summary>
        ''' Increase the column counter for the given classification.
        ''' </summary>        
        Friend Sub IncreaseColumnClassificationCounter(ByVal id As Integer)
            Dim columnCounts As Dictionary(Of Integer, Integer)
            ' The rule kept by both counter dictionaries is that a key is present only while its
            ' count is at least 1. For example, two increases and one decrease leave 1, and a
            ' further decrease removes the key. ContainsKey therefore means "in use".
            If _columnClassifications.ContainsKey(id) Then
                columnCounts = _columnClassifications
                columnCounts(id) = columnCounts(id) + 1
            Else
                _columnClassifications.Add(id, 1)
            End If
        End Sub

        ''' <summary>
        ''' Decrease the column counter for the given classification.
        ''' </summary>        
        Friend Sub DecreaseColumnClassificationCounter(ByVal id As Integer)
            Dim columnCounts As Dictionary(Of Integer, Integer)
            If _columnClassifications.ContainsKey(id) Then
                ' When the count reaches 1, the key is removed rather than stored as 0, so
                ' HasClassifiedColumns turns False at once. A decrease for an id that is not
                ' present is ignored, so counts never go below 1.
                If _columnClassifications(id) = 1 Then
                    ' classification is no longer used, remove it.
                    _columnClassifications.Remove(id)
                Else
                    columnCounts = _columnClassifications
                    columnCounts(id) = columnCounts(id) - 1
                End If
            End If
        End Sub

        ''' <summary>
        ''' Get whether columns are classified with the given classification.
        ''' </summary>
        Public Default ReadOnly Property HasClassifiedColumns(ByVal key As ClassificationKey) As Boolean
            Get
                EnsureSnapshots()
                ' This relies on the counter rule that unused classifications have no key, so no
                ' count check is needed.
                Return _columnClassifications.ContainsKey(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Increase the counter for the given classification.
        ''' </summary>        
        Friend Sub IncreaseClassificationCounter(ByVal id As Integer)
            Dim columnDombination As Dictionary(Of Integer, Integer)
            ' assure count values available.
            If _rowViewsClassifications.ContainsKey(id) Then
                columnDombination = _rowViewsClassifications
                ' increase the count for the given classification.
                columnDombination(id) = columnDombination(id) + 1
            Else
                _rowViewsClassifications.Add(id, 1)
            End If
        End Sub

        ''' <summary>
        ''' Decrease the counter for the given classification.
        ''' </summary>        
        Friend Sub DecreaseClassificationCounter(ByVal id As Integer)
            Dim columnDombination As Dictionary(Of Integer, Integer)
            If _rowViewsClassifications.ContainsKey(id) Then
                ' decrement count value.
                ' assure count value does not get below zero.  
                columnDombination = _rowViewsClassifications
                ' When the count reaches 1, the key is removed rather than set to 0, which keeps
                ' the count from going below 1. A decrease for an absent id does nothing.
                If columnDombination(id) = 1 Then
                    ' classification is no longer used, remove it.
                    _rowViewsClassifications.Remove(id)
                Else
                    columnDombination(id) = columnDombination(id) - 1
                End If
            End If

        End Sub

        ''' <summary>
        ''' Get whether rows are classified with the given classification.
        ''' </summary>
        Public ReadOnly Property HasClassifiedRows(ByVal key As ClassificationKey) As Boolean
            Get
                EnsureSnapshots()
                ' This is True only while at least one increase for the classification has no
                ' matching decrease.
                Return _rowViewsClassifications.ContainsKey(key.Value)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Called before the tables are created.
        ''' </summary>
        Protected Overridable Sub BeforeCreateTables()
        End Sub

    End Class

End Namespace
